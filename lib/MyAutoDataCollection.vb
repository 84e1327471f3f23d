Imports System.Web.UI
Imports MyWebTools

Namespace MyAutoDataCollection.CollectByAttributes

    ''' <summary>
    ''' Moves one row between a table and the controls below a control: control ctl_X holds column X, whatever its case.
    ''' </summary>
    Public Class SingleData

        ''' <summary>
        ''' Collects the controls into the table's first row; an empty table gets its row first.
        ''' </summary>
        Public Shared Sub CollectData(ByVal parParent As Control, ByVal parDT As DataTable)
            If parDT.Rows.Count = 0 Then parDT.Rows.Add(parDT.NewRow)
            CollectData(parParent, parDT.Rows(0), True)
        End Sub

        ''' <summary>
        ''' Collects the controls into the row. Empty text becomes DBNull in a column that is not text; with
        ''' parSkipMissing, a column whose control is not there keeps its value, else it becomes DBNull.
        ''' </summary>
        Public Shared Sub CollectData(ByVal parParent As Control, ByVal parRow As DataRow, ByVal parSkipMissing As Boolean)
            For Each col As DataColumn In parRow.Table.Columns
                Dim ctl As Control = ObjCtrlTool.FindCtrl(parParent, "ctl_" & col.ColumnName)
                If ctl Is Nothing Then
                    If Not parSkipMissing Then parRow(col) = DBNull.Value
                    Continue For
                End If
                Dim objValue As Object = ObjCtrlTool.CtrlValue(ctl)
                If col.DataType IsNot GetType(String) AndAlso TypeOf objValue Is String AndAlso CStr(objValue).Trim = "" Then
                    objValue = DBNull.Value
                End If
                parRow(col) = If(objValue, DBNull.Value)
            Next
        End Sub

        Public Shared Sub SetDataToCtrl(ByVal parParent As Control, ByVal parRow As DataRow)
            For Each col As DataColumn In parRow.Table.Columns
                ObjCtrlTool.SetCtrlVal(parParent, "ctl_" & col.ColumnName, parRow(col))
            Next
        End Sub

        Public Shared Sub ClearCtrlData(ByVal parParent As Control, ByVal parDT As DataTable)
            For Each col As DataColumn In parDT.Columns
                ObjCtrlTool.SetCtrlVal(parParent, "ctl_" & col.ColumnName, Nothing)
            Next
        End Sub

    End Class

End Namespace
