' Holds one layer: the id and name from GBase, a description, a color number, hidden and locked
' flags and a list of entities, and writes them as XML. ToXml writes into a writer the caller has
' already opened and returns after closing its Layer element. A parent such as GPage can therefore
' call it once per layer inside its own element.
Option Strict Off
Option Explicit On

Imports System.Xml.Serialization


'''''''''''''''''''''''''''''''''''''''''
' Class:    GLayer                     '
' Purpose:  Define a Layer             '
'''''''''''''''''''''''''''''''''''''''''
<XmlRoot("layer")> _
Public Class GLayer
  Inherits GBase

#Region "Private Data"
  Dim _Color As Integer = 0
  Dim _Description As String = ""
  ''' <summary>
  ''' Starts as an empty list rather than Nothing, so a new layer writes no Entities element. The
  ''' setter can still store Nothing here, and ToXml checks for that as well.
  ''' </summary>
  Dim _Entities As New ArrayList
  Dim _Hidden As Boolean = False
  Dim _Locked As Boolean = False
#End Region

#Region "Public Properties"
  Public Property Color() As Integer
    Get
      Color = _Color
    End Get
    Set(ByVal Value As Integer)
      _Color = Value
    End Set
  End Property

  Public Property Description() As String
    Get
      Description = _Description
    End Get
    Set(ByVal Value As String)
      _Description = Value
    End Set
  End Property

  Public Property Entities() As ArrayList
    Get
      Entities = _Entities
    End Get
    Set(ByVal Value As ArrayList)
      _Entities = Value
    End Set
  End Property

  Public Property Hidden() As Boolean
    Get
      Hidden = _Hidden
    End Get
    Set(ByVal Value As Boolean)
      _Hidden = Value
    End Set
  End Property

  Public Property Locked() As Boolean
    Get
      Locked = _Locked
    End Get
    Set(ByVal Value As Boolean)
      _Locked = Value
    End Set
  End Property
#End Region

#Region "Constructors and Destructors"
#End Region

#Region "Public Methods"
#Region "KML"
#End Region

#Region "Text Files"
#End Region

#Region "XML"
  ''' <summary>
  ''' Writes a Layer element and leaves out optional parts that hold their defaults: the ID
  ''' attribute and the Name, Description and Color elements appear only when non-empty or non-zero.
  ''' Any exception is rethrown as a new Exception whose text is this class and method name followed
  ''' by the original message.
  ''' </summary>
  Public Sub ToXml(ByRef proXmlTextWriter As dalnoNex.Xml.TextWriter.CXmlTextWriter)
    Try
      proXmlTextWriter.ElementStart("Layer")
      If MyBase.id <> "" Then proXmlTextWriter.AttributeString("ID", MyBase.id) 'default

      If MyBase.name <> "" Then proXmlTextWriter.ElementString("Name", MyBase.name) 'default
      If Me.Description <> "" Then proXmlTextWriter.ElementString("Description", Me.Description) 'default
      If Me.Color <> 0 Then proXmlTextWriter.ElementString("Color", Me.Color.ToString) 'default
      ' Hidden and Locked are always written as True or False, unlike the optional elements above.
      If Me.Hidden Then proXmlTextWriter.ElementString("Hidden", "True") Else proXmlTextWriter.ElementString("Hidden", "False")
      If Me.Locked Then proXmlTextWriter.ElementString("Locked", "True") Else proXmlTextWriter.ElementString("Locked", "False")

      If Not (Me.Entities Is Nothing) Then
        If Me.Entities.Count > 0 Then
          proXmlTextWriter.ElementStart("Entities")
          Dim loEntity As GEntity
          For Each loEntity In Me.Entities
            ' Each entity is written by its ToKml method with this same writer, inside the
            ' Entities element. That wrapper is opened only when the list holds at least one item.
            If TypeOf loEntity Is GEntity Then loEntity.ToKml(proXmlTextWriter)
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
