' Declares the COM-facing connection contract, a late-bound IDispatch counterpart of
' IDAO.IConnection.
Imports System.Xml.Serialization


Namespace DaoShim
''' <summary>
''' Defines an interface to connection objects
''' </summary>
<Runtime.InteropServices.InterfaceType(Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch), XmlRoot("connection")> Public Interface IDConnection

    ReadOnly Property ConnectString() As String

    ReadOnly Property DatabaseName() As String

    ReadOnly Property Name() As String

    ''' <summary>
    ''' Left out of XML output and of COM type information, while ProviderType stays visible to
    ''' both.
    ''' </summary>
    <XmlIgnore(), Runtime.InteropServices.ComVisible(False)> Property Provider() As dalnoNex.IDAL.IDALProvider

    Property ProviderType() As dalnoNex.DAL.Constants.ProviderTypes

    Property ServerName() As String

End Interface
End Namespace
