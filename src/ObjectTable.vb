''' <summary>
''' Exposes a two-dimensional Object array through IObjectTable: ObjectTable reads dimension 1 as
''' rows and dimension 2 as columns, while ObjectTableTransposed reads dimensions swapped, matching
''' the (column, row) layout DataCleaner works on. Bounds come from LBound and UBound, so arrays
''' that do not start at zero work, and every bound is -1 when the array is Nothing.
''' </summary>
Public Class ObjectTable
    Implements IObjectTable

    Private Values(,) As Object

    Public ReadOnly Property FirstColumn As Integer Implements IObjectTable.FirstColumn
        Get
            If Values Is Nothing Then Return -1
            ' LBound and UBound take a one-based dimension number, so 2 means the second index of
            ' Values(row, column).
            Return LBound(Values, 2)
        End Get
    End Property

    Public ReadOnly Property LastColumn As Integer Implements IObjectTable.LastColumn
        Get
            If Values Is Nothing Then Return -1
            Return UBound(Values, 2)
        End Get
    End Property

	Public ReadOnly Property FirstRow As Integer Implements IObjectTable.FirstRow
		Get
			If Values Is Nothing Then Return -1
			Return LBound(Values, 1)
		End Get
	End Property

	Public ReadOnly Property LastRow As Integer Implements IObjectTable.LastRow
        Get
            If Values Is Nothing Then Return -1
            Return UBound(Values, 1)
        End Get
    End Property

    Public Function GetValue(row As Integer, column As Integer) As Object Implements IObjectTable.GetValue
        Return Values(row, column)
    End Function

	Public Sub New(values(,) As Object)
		Me.Values = values
	End Sub

End Class

Public Class ObjectTableTransposed
	Implements IObjectTable

	Private Values(,) As Object

	Public ReadOnly Property FirstColumn As Integer Implements IObjectTable.FirstColumn
		Get
			If Values Is Nothing Then Return -1
			Return LBound(Values, 1)
		End Get
	End Property

	Public ReadOnly Property LastColumn As Integer Implements IObjectTable.LastColumn
		Get
			If Values Is Nothing Then Return -1
			Return UBound(Values, 1)
		End Get
	End Property

	Public ReadOnly Property FirstRow As Integer Implements IObjectTable.FirstRow
		Get
			If Values Is Nothing Then Return -1
			Return LBound(Values, 2)
		End Get
	End Property

	Public ReadOnly Property LastRow As Integer Implements IObjectTable.LastRow
		Get
			If Values Is Nothing Then Return -1
			Return UBound(Values, 2)
		End Get
	End Property

	Public Function GetValue(row As Integer, column As Integer) As Object Implements IObjectTable.GetValue
		' Swapping the arguments reads Values(column, row) directly, with no rearranged copy of
		' the array.
		Return Values(column, row)
	End Function

	Public Sub New(values(,) As Object)
		Me.Values = values
	End Sub

End Class
