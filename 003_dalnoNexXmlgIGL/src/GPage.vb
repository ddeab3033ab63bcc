' Holds a page: the id and name from GBase, a type number, a description, a raw block of property
' bytes and a list of layers, and writes the whole tree as XML. ToXml opens a Page element and
' calls GLayer.ToXml for each layer in turn on the same writer. The layer elements therefore nest
' inside the page's Layers element.
Option Strict Off
Option Explicit On

Imports System.Xml.Serialization

'''''''''''''''''''''''''''''''''''''''''
' Class:    GPage                      '
' Purpose:  Define a Page              '
'''''''''''''''''''''''''''''''''''''''''
<XmlRoot("page")> _
Public Class GPage
  Inherits GBase

#Region "Private Data"
  Dim _Description As String = ""
  Dim _Layers As New ArrayList
  Dim _Properties As Byte()
  Dim _Type As Integer = 0
#End Region

#Region "Public Properties"
  Public Property Description() As String
    Get
      Description = _Description
    End Get
    Set(ByVal Value As String)
      _Description = Value
    End Set
  End Property

  Public Property Layers() As ArrayList
    Get
      Layers = _Layers
    End Get
    Set(ByVal Value As ArrayList)
      _Layers = Value
    End Set
  End Property

  Public Property Properties() As Byte()
    Get
      Properties = _Properties
    End Get
    Set(ByVal Value As Byte())
      _Properties = Value
    End Set
  End Property

  Public Property Type() As Integer
    Get
      Type = _Type
    End Get
    Set(ByVal Value As Integer)
      _Type = Value
    End Set
  End Property
#End Region

#Region "Constructors and Destructors"
  Public Sub New()
    MyBase.New()
  End Sub
  ''' <summary>
  ''' Fills every field in one call, with id and name going to the GBase members. Layers keeps the
  ''' empty list made by the field initializer.
  ''' </summary>
  Public Sub New(ByVal pvsID As String, _
                 ByVal pviType As Integer, _
                 ByVal pvsName As String, _
                 ByVal pvsDescription As String, _
                 ByRef prxProperties As Byte())
    Me.New()
    Try
      MyBase.id = pvsID
      Me._Type = pviType
      MyBase.name = pvsName
      Me._Description = pvsDescription
      Me._Properties = prxProperties
    Catch ex As Exception
      Throw New Exception("Error in " & _
                        Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString & "." & _
                        Reflection.MethodBase.GetCurrentMethod.Name & ":" & _
                        ex.Message)
    End Try
  End Sub
#End Region

#Region "Public Methods"
#Region "KML"
#End Region

#Region "Text Files"
#End Region

#Region "XML"
  ''' <summary>
  ''' Child order is fixed: ID attribute, PageType, Name, Description, Properties, then Layers.
  ''' PageType, Name and Description are omitted when zero or empty, and Layers when the list is
  ''' Nothing or empty.
  ''' </summary>
  Public Sub ToXml(ByRef proXmlTextWriter As dalnoNex.Xml.TextWriter.CXmlTextWriter)
    Try
      proXmlTextWriter.ElementStart("Page")
      If MyBase.id <> "" Then proXmlTextWriter.AttributeString("ID", MyBase.id) 'default

      If Me.Type <> 0 Then proXmlTextWriter.ElementString("PageType", Me.Type.ToString) 'default
      If MyBase.name <> "" Then proXmlTextWriter.ElementString("Name", MyBase.name) 'default
      If Me.Description <> "" Then proXmlTextWriter.ElementString("Description", Me.Description) 'default
      ' Properties is written whether or not a byte array was ever assigned; what appears for
      ' Nothing depends on ElementByte.
      proXmlTextWriter.ElementByte("Properties", Me.Properties)

      If Not (Me.Layers Is Nothing) Then
        If Me.Layers.Count > 0 Then
          proXmlTextWriter.ElementStart("Layers")
          Dim loObject As Object
          For Each loObject In Me.Layers
            ' Items that are not GLayer are skipped, so other objects in the list produce no
            ' output and no error.
            If TypeOf loObject Is GLayer Then CType(loObject, GLayer).ToXml(proXmlTextWriter)
          Next
          proXmlTextWriter.ElementEnd()
        End If
      End If
      proXmlTextWriter.ElementEnd()
    Catch ex As Exception
      Throw New Exception("Error in " & Reflection.MethodBase.GetCurrentMethod().DeclaringType.ToString & "." & Reflection.MethodBase.GetCurrentMethod.Name & ":" & ex.Message)
    End Try
  End Sub
#End Region

#End Region

End Class
