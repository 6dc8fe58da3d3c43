Imports System.Data.OracleClient

Namespace clsTANTO
    ''' <summary>担当者マスタ</summary>
    Public Class mclsTANTO
        Inherits clsMasterBase
        Public mintKAISYA As Integer
        Public mlngCD As Long
        Public mstrTANTO_Name As String

        '   (会社, 担当者) の名称を mstrTANTO_Name へ。無ければ False
        Public Function fncTANTO_Check() As Boolean
            Dim objRow() As Object = fncFirstRow(mcnnMate, "SELECT NAME FROM TANTOMF WHERE KAISYA = :kaisya AND TANTO = :tanto",
                                                 "kaisya", mintKAISYA, "tanto", mlngCD)
            If objRow Is Nothing Then Return False
            mstrTANTO_Name = CStr(objRow(0))
            Return True
        End Function

        ''' <summary>
        ''' Adds a row of zeros keyed (store, staff) for each staff of the master whose store meets
        ''' strTenpo (an SQL condition on the store, e.g. " = 3") and whose code lies in the range:
        ''' with blnItem for the staff's store, with blnTotal for 99999. Keys already there stay.
        ''' </summary>
        Public Function FncTANTO_DataTable_Get_Tenpo(ByVal dtb As DataTable, ByVal blnItem As Boolean, ByVal blnTotal As Boolean,
                                                   ByVal strTenpo As String, ByVal lngFrom As Long, ByVal lngTo As Long) As Boolean
            Dim dtbTanto As New DataTable
            Using cmd As New OracleCommand("SELECT TENPO, TANTO FROM TANTOMF WHERE KAISYA = :kaisya AND TENPO " & strTenpo &
                                           " AND TANTO BETWEEN :tanto_from AND :tanto_to ORDER BY TENPO, TANTO", mcnnMate)
                cmd.Parameters.AddWithValue("kaisya", mintKAISYA)
                cmd.Parameters.AddWithValue("tanto_from", lngFrom)
                cmd.Parameters.AddWithValue("tanto_to", lngTo)
                Using rdr As OracleDataReader = cmd.ExecuteReader()
                    dtbTanto.Load(rdr)
                End Using
            End Using
            For Each row As DataRow In dtbTanto.Rows
                If blnItem Then subRow_Add(dtb, row("TENPO"), row("TANTO"))
                If blnTotal Then subRow_Add(dtb, 99999, row("TANTO"))
            Next
            Return True
        End Function

        Private Sub subRow_Add(ByVal dtb As DataTable, ByVal objTenpo As Object, ByVal objTanto As Object)
            If dtb.Rows.Find(New Object() {objTenpo, objTanto}) IsNot Nothing Then Return
            Dim rowNew As DataRow = dtb.NewRow()
            rowNew("TENPO") = objTenpo
            rowNew("TANTO") = objTanto
            dtb.Rows.Add(rowNew)
        End Sub
    End Class
End Namespace
