''' -----------------------------------------------------------------------------
''' <summary>
''' This class provides support for the For-Each statement.
''' </summary>
''' <remarks>
''' </remarks>
''' -----------------------------------------------------------------------------
Namespace DBM.Jet
''' <summary>
''' AutoDual exposes the enumerator to COM callers as well as .NET code.
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Friend Class JetDatabasesEnumerator
    Implements System.Collections.IEnumerator, IDisposable

#Region "Private Member Variables"

    Private _Items As gInt8d.DDatabases
    ''' <summary>
    ''' A position of -1 means before the first item. Current is valid only after MoveNext has
    ''' returned True; reading it at -1 passes -1 to Item and fails with a wrapped Exception.
    ''' </summary>
    Private _Position As Integer = -1

#End Region

#Region "Constructor"

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Constructor method for this Enumerator class.
    ''' </summary>
    ''' <param name="poDbCollection"></param>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Sub New(ByVal poDbCollection As gInt8d.DDatabases)
        Try
            Me._Items = poDbCollection
        Catch Ex As Exception
            Throw New Exception("Error in New(): " & Ex.Message)
        End Try
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Dispose of this object.
    ''' </summary>
    ''' <remarks>
    ''' <p>
    ''' This method lets us do cleanup on the shared object without waiting
    ''' for the GC to decommission the object
    ''' </p>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Sub Dispose() Implements IDisposable.Dispose
        ' After Dispose the collection reference is gone, so MoveNext and Current fail with a
        ' wrapped Exception until a new enumerator is obtained.
        Me._Items = Nothing

        ' Force the GC to run and reclaim the object
        System.GC.Collect()
    End Sub

#End Region

#Region "IEnumerator Methods"

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Get the database at the current position of this Enumerator.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>
    ''' This property is implemented to fulfill the requirement of the 
    ''' IEnumerator interface.
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public ReadOnly Property Current() As Object Implements System.Collections.IEnumerator.Current
        Get
            Try
                ' Must declare a variable for each instance in order to
                ' ensure option-strict compliant code. 
                Dim CurItem As gInt8d.DDataBase = Me._Items.Item(Me._Position)
                ' Each read of Current builds a new JetDatabase, so two reads at the same position
                ' return different wrapper objects.
                Return New JetDatabase(CurItem)
            Catch Ex As Exception
                Throw New Exception("Error in Current() get: " & Ex.Message)
            End Try
        End Get
    End Property

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Advances the internal position of this Enumerator class. Returns 
    ''' <b>False</b> if the enumerator is positioned after the last element of the 
    ''' collection. 
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>
    ''' Each call to this method advances the internal position of this Enumerator 
    ''' instance and returns True if the enumerator is successfully advanced to the 
    ''' next element; False if the enumerator has passed the end of the collection.
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
        ' Count is read again on every call, so a collection that grows or shrinks during the loop
        ' moves the stopping point. With a Count of 2, the calls return True (position 0), True
        ' (position 1), then False (position 2). Later calls keep incrementing and keep returning
        ' False.
        Try
            ' Increment the position
            Me._Position += 1

            ' Ensure that the position is valid
            Return _Position < Me._Items.Count
        Catch Ex As Exception
            Throw New Exception("Error in MoveNext(): " & Ex.Message)
        End Try
    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Set the internal position of this Enumerator to its initial position. 
    ''' </summary>
    ''' <remarks>
    ''' This method is implemented to fulfill the requirement of the 
    ''' <see cref="IEnumerator">IEnumerator Interface</see>.
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Sub Reset() Implements System.Collections.IEnumerator.Reset
        ' After Reset, the next MoveNext moves to position 0 and Current reads the first item
        ' again.
        Try
            ' Reset the position. Note: Collections are zero-index
            Me._Position = -1
        Catch Ex As Exception
            Throw New Exception("Error in Reset(): " & Ex.Message)
        End Try
    End Sub

#End Region


End Class
End Namespace
