' Holds a list of data points and exports them either as KML placemarks or as LandXML, with every
' failure rethrown as a new Exception whose message puts the declaring type and method name before
' the original message. Add appends to the list that both exports walk. ToKml turns each data
' point with point geometry into placemarks inside one "DataPoints" folder. ToLandXml hands each
' item, in list order, to that item's own writer method and adds no wrapper element.
Option Strict Off
Option Explicit On

#Region "<GDataPoints>"
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> Public Class GDataPoints
    Inherits GBase

    ''' <summary>
    ''' Friend, so other code in the assembly can change the list directly. Both exports cast every
    ''' entry to GDataPoint, so any other object placed here makes them throw.
    ''' </summary>
    Friend _Items As ArrayList = New ArrayList

    Public Sub New()
    End Sub

    Public ReadOnly Property Items() As ArrayList
        Get
            Return Me._Items
        End Get
    End Property

    Public Sub Add(ByVal pvoItem As GDataPoint)
        Try
            Me._Items.Add(pvoItem)
        Catch ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.ToString & "." & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Sub

    Public Sub ToKml(ByRef proFolder As KML.KFolder, ByVal pvoDocumentProperties As GDocumentProperties)
        Try
            If Me.Items.Count > 0 Then

                Dim pointFolder As New KML.KFolder("DataPoints")
                For Each oGDataPoint As GDataPoint In Me.Items
                    ' Data points whose pointGeometry is not the string "point" are skipped and
                    ' add nothing to the folder.
                    If oGDataPoint.pointGeometry = "point" Then
                        ' One placemark per 3D coordinate: a point-type data point with three
                        ' coordinates yields three placemarks, all carrying its name and
                        ' description.
                        For Each point3D As GPoint3D In oGDataPoint.PointList3D.Items
                            Dim kCoordinates As KML.KCoordinates = point3D.ToKml(pvoDocumentProperties)
                            Dim kPoint As New KML.KPoint(kCoordinates)
                            Dim kPlacemark As New KML.KPlacemark(kPoint)
                            kPlacemark.description = oGDataPoint.desc
                            kPlacemark.name = oGDataPoint.name
                            pointFolder.Features.Add(kPlacemark)
                        Next
                    End If
                Next
                ' The folder is attached whenever the list is non-empty, even when no item had
                ' point geometry and it holds no placemarks.
                proFolder.Features.Add(pointFolder)

            End If
        Catch ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.ToString & "." & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Sub

    Public Sub ToLandXml(ByRef proXmlTextWriter As TextWriter.CXmlTextWriter)
        Try
            If Me.Items.Count > 0 Then
                For Each oItem As GDataPoint In Me.Items
                    oItem.ToLandXml(proXmlTextWriter)
                Next
            End If

        Catch ex As Exception
            Throw New Exception("Error in " & System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.ToString & "." & System.Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
        End Try
    End Sub
End Class
#End Region
