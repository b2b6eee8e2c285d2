Namespace Cylaza.Mediware.CAS.Core

    ''' <summary>The print tables that a template defines.</summary>
    Public Class PrintTableList
        Inherits List(Of PrintTable)

        ''' <summary>The table for a marker such as "[Item List]", Nothing where none is defined.</summary>
        Public Function GetPrintTable(ByVal marker As String) As PrintTable
            Return Find(Function(table) "[" & table.Name & "]" = marker)
        End Function

    End Class

    ''' <summary>
    ''' The layout of a table that a print inserts at a marker: the styles of the table, its header
    ''' row and its item rows, and its fields in order.
    ''' </summary>
    Public Class PrintTable
        Public Property Name As String
        Public Property TableStyle As String
        Public Property HeaderRowStyle As String
        Public Property HeaderDefaultCellStyle As String
        Public Property ItemRowStyle As String
        Public Property ItemDefaultCellStyle As String
        Public Property Fields As New List(Of PrintTableField)
    End Class

    Public Class PrintTableField
        Public Property Id As String
        Public Property Title As String
        Public Property Visible As Boolean
        Public Property HeaderStyle As String
        Public Property ItemStyle As String
    End Class

End Namespace
