' Stands in for the Jet 4.0 OLE DB provider (System.Data.OleDb) for tests on Linux, handing on to SQLite.
' This file: parameters. Jet binds by position: the first ? (or @name) in the text takes the first
' parameter added, and so on; the names do not matter.
Option Strict On
Option Explicit On

Imports System.Collections
Imports System.Data.Common

Namespace System.Data.OleDb

    ''' <summary>
    ''' A parameter keeps a name, a value and a DbType, and the collection keeps parameters in the
    ''' order they are added. DbType is worked out from the value until it is set explicitly. Unlike
    ''' the real OleDbParameter, it has no OleDbType, Precision or Scale. Name lookup in the
    ''' collection ignores case and returns the first match.
    ''' </summary>
    Public NotInheritable Class OleDbParameter
        Inherits DbParameter

        Private _name As String = ""
        Private _value As Object
        Private _dbType As DbType = DbType.String
        Private _dbTypeSet As Boolean

        Public Sub New()
        End Sub

        Public Sub New(name As String, value As Object)
            ParameterName = name
            Me.Value = value
        End Sub

        Public Overrides Property DbType As DbType
            Get
                If _dbTypeSet OrElse _value Is Nothing OrElse TypeOf _value Is DBNull Then Return _dbType
                Select Case Type.GetTypeCode(_value.GetType())
                    Case TypeCode.Boolean : Return DbType.Boolean
                    Case TypeCode.Byte : Return DbType.Byte
                    Case TypeCode.Int16 : Return DbType.Int16
                    Case TypeCode.Int32 : Return DbType.Int32
                    Case TypeCode.Int64 : Return DbType.Int64
                    Case TypeCode.Single : Return DbType.Single
                    Case TypeCode.Double : Return DbType.Double
                    Case TypeCode.Decimal : Return DbType.Decimal
                    Case TypeCode.DateTime : Return DbType.DateTime
                    Case Else : Return DbType.String
                End Select
            End Get
            Set(value As DbType)
                _dbType = value
                _dbTypeSet = True
            End Set
        End Property

        Public Overrides Sub ResetDbType()
            _dbTypeSet = False
            _dbType = DbType.String
        End Sub

        Public Overrides Property Direction As ParameterDirection = ParameterDirection.Input
        Public Overrides Property IsNullable As Boolean

        Public Overrides Property ParameterName As String
            Get
                Return _name
            End Get
            Set(value As String)
                _name = If(value, "")
            End Set
        End Property

        Public Overrides Property SourceColumn As String = ""
        Public Overrides Property SourceColumnNullMapping As Boolean
        Public Overrides Property Size As Integer

        Public Overrides Property Value As Object
            Get
                Return _value
            End Get
            Set(value As Object)
                _value = value
            End Set
        End Property

        Public Overrides Function ToString() As String
            Return _name
        End Function
    End Class

    Public NotInheritable Class OleDbParameterCollection
        Inherits DbParameterCollection

        Private ReadOnly _items As New List(Of OleDbParameter)
        Private ReadOnly _sync As New Object

        Friend Sub New()
        End Sub

        Public Function AddWithValue(parameterName As String, value As Object) As OleDbParameter
            Return Add(New OleDbParameter(parameterName, value))
        End Function

        Public Overloads Function Add(value As OleDbParameter) As OleDbParameter
            If value Is Nothing Then Throw New ArgumentNullException(NameOf(value))
            ' The real collection throws when a parameter is already contained by another
            ' OleDbParameterCollection, but this stub does no such check. It also allows the same
            ' parameter to be added twice.
            _items.Add(value)
            Return value
        End Function

        Public Overloads Function Add(parameterName As String, value As Object) As OleDbParameter
            Return Add(New OleDbParameter(parameterName, value))
        End Function

        Public Overloads Overrides Function Add(value As Object) As Integer
            _items.Add(AsParam(value))
            Return _items.Count - 1
        End Function

        Private Shared Function AsParam(value As Object) As OleDbParameter
            Dim p = TryCast(value, OleDbParameter)
            If p Is Nothing Then Throw New InvalidCastException("The OleDbParameterCollection only accepts non-null OleDbParameter type objects.")
            Return p
        End Function

        Default Public Shadows Property Item(index As Integer) As OleDbParameter
            Get
                Return _items(index)
            End Get
            Set(value As OleDbParameter)
                _items(index) = value
            End Set
        End Property

        Default Public Shadows Property Item(parameterName As String) As OleDbParameter
            Get
                Return _items(IndexOfName(parameterName))
            End Get
            Set(value As OleDbParameter)
                _items(IndexOfName(parameterName)) = value
            End Set
        End Property

        Private Function IndexOfName(name As String) As Integer
            Dim i = IndexOf(name)
            If i < 0 Then Throw New IndexOutOfRangeException("An OleDbParameter with ParameterName '" & name & "' is not contained by this OleDbParameterCollection.")
            Return i
        End Function

        Public Overrides ReadOnly Property Count As Integer
            Get
                Return _items.Count
            End Get
        End Property

        Public Overrides ReadOnly Property SyncRoot As Object
            Get
                Return _sync
            End Get
        End Property

        Public Overrides Sub AddRange(values As Array)
            For Each v In values
                Add(v)
            Next
        End Sub

        Public Overrides Sub Clear()
            _items.Clear()
        End Sub

        Public Overrides Function Contains(value As Object) As Boolean
            Return _items.Contains(TryCast(value, OleDbParameter))
        End Function

        Public Overrides Function Contains(value As String) As Boolean
            Return IndexOf(value) >= 0
        End Function

        Public Overrides Sub CopyTo(array As Array, index As Integer)
            CType(_items, ICollection).CopyTo(array, index)
        End Sub

        Public Overrides Function GetEnumerator() As IEnumerator
            Return _items.GetEnumerator()
        End Function

        Public Overrides Function IndexOf(value As Object) As Integer
            Return _items.IndexOf(TryCast(value, OleDbParameter))
        End Function

        Public Overrides Function IndexOf(parameterName As String) As Integer
            For i = 0 To _items.Count - 1
                If String.Equals(_items(i).ParameterName, parameterName, StringComparison.OrdinalIgnoreCase) Then Return i
            Next
            Return -1
        End Function

        Public Overrides Sub Insert(index As Integer, value As Object)
            _items.Insert(index, AsParam(value))
        End Sub

        Public Overrides Sub Remove(value As Object)
            _items.Remove(AsParam(value))
        End Sub

        Public Overrides Sub RemoveAt(index As Integer)
            _items.RemoveAt(index)
        End Sub

        Public Overrides Sub RemoveAt(parameterName As String)
            _items.RemoveAt(IndexOfName(parameterName))
        End Sub

        Protected Overrides Function GetParameter(index As Integer) As DbParameter
            Return _items(index)
        End Function

        Protected Overrides Function GetParameter(parameterName As String) As DbParameter
            Return _items(IndexOfName(parameterName))
        End Function

        Protected Overrides Sub SetParameter(index As Integer, value As DbParameter)
            _items(index) = AsParam(value)
        End Sub

        Protected Overrides Sub SetParameter(parameterName As String, value As DbParameter)
            _items(IndexOfName(parameterName)) = AsParam(value)
        End Sub
    End Class

End Namespace
