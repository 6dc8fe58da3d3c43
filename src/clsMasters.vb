Imports System.Data.OracleClient

''' <summary>What every master class holds: the connection in use and the shared clsCommDB.</summary>
Public MustInherit Class clsMasterBase
    ''' <summary>
    ''' Callers set both fields before using a query method; fncFirstRow runs on mcnnMate.
    ''' </summary>
    Public mcnnMate As OracleConnection
    Public mobjcommDB As clsCommDB.mclsCommDB

    ''' <summary>The first row of strSQL, its parameters given as name, value, ...; Nothing when there is none.</summary>
    Friend Shared Function fncFirstRow(ByVal cnn As OracleConnection, ByVal strSQL As String, ByVal ParamArray objParams() As Object) As Object()
        ' The parameters alternate name and value, so they must come in pairs. Only the first row
        ' is read and the rest are ignored.
        Using cmd As New OracleCommand(strSQL, cnn)
            For i As Integer = 0 To objParams.Length - 1 Step 2
                cmd.Parameters.AddWithValue(CStr(objParams(i)), objParams(i + 1))
            Next
            Using rdr As OracleDataReader = cmd.ExecuteReader()
                If Not rdr.Read() Then Return Nothing
                ' The array is sized to the column count, and GetValues fills it in SELECT order,
                ' with database nulls left as DBNull.
                Dim objRow(rdr.FieldCount - 1) As Object
                rdr.GetValues(objRow)
                Return objRow
            End Using
        End Using
    End Function
End Class

'   一覧表用のマスタクラス：このプログラムでは接続を受け取るだけ
Namespace clsDBNRI : Public Class mclsDBNRI : Inherits clsMasterBase : End Class : End Namespace
Namespace clsBUNRI : Public Class mclsBUNRI : Inherits clsMasterBase : End Class : End Namespace
Namespace clsBUMON : Public Class mclsBUMON : Inherits clsMasterBase : End Class : End Namespace
Namespace clsREGMF : Public Class mclsREGMF : Inherits clsMasterBase : End Class : End Namespace
Namespace clsSIIRE : Public Class mclsSIIRE : Inherits clsMasterBase : End Class : End Namespace
Namespace clsMAKER : Public Class mclsMAKER : Inherits clsMasterBase : End Class : End Namespace
Namespace clsSYOHN : Public Class mclsSYOHN : Inherits clsMasterBase : End Class : End Namespace
Namespace clsKMF : Public Class mclsKMF : Inherits clsMasterBase : End Class : End Namespace
Namespace clsCLASS : Public Class mclsCLASS : Inherits clsMasterBase : End Class : End Namespace

Namespace frmMASTER_GET
    ''' <summary>単項目一覧：このプログラムでは接続を受け取るだけ</summary>
    Public Class mfrmMASTER_GET
        Public mcnnMate As OracleConnection
    End Class
End Namespace

Namespace clsTENPO
    ''' <summary>店舗マスタ</summary>
    Public Class mclsTENPO
        Inherits clsMasterBase
        ''' <summary>
        ''' Set mintKAISYA and mintCD before fncTENPO_Check; on success the name goes into
        ''' mstrTENPO_Name.
        ''' </summary>
        Public mintKAISYA As Integer
        Public mintCD As Integer
        Public mstrTENPO_Name As String

        '   (会社, 店舗) の名称を mstrTENPO_Name へ。無ければ False
        Public Function fncTENPO_Check() As Boolean
            Dim objRow() As Object = fncFirstRow(mcnnMate, "SELECT NAME FROM TENPOMF WHERE KAISYA = :kaisya AND TENPO = :tenpo",
                                                 "kaisya", mintKAISYA, "tenpo", mintCD)
            If objRow Is Nothing Then Return False
            mstrTENPO_Name = CStr(objRow(0))
            Return True
        End Function
    End Class
End Namespace

Namespace clsSYSTM
    ''' <summary>システムマスタ：期首と締日</summary>
    Public Class mclsSYSTM
        Inherits clsMasterBase
        Public Structure SYSTMData
            Public mintKAISYA As Integer
            Public mintHAJIME As Integer     '   期首
            Public mintSIME As Integer       '   締日  0 = 月末締め
        End Structure
        ''' <summary>
        ''' There is only one element, and index 0 holds both the company key and the results.
        ''' </summary>
        Public mudtSYSTM(0) As SYSTMData

        Public Sub subシステム_Clear_All()
            ' ReDim leaves one blank element, which clears mintKAISYA too, so it has to be set
            ' again before fncシステム_get.
            ReDim mudtSYSTM(0)
        End Sub

        Public Function fncシステム_get() As Boolean
            ' The company key is read from mudtSYSTM(0), and HAJIME and SIME are written back into
            ' the same element; no row returns False and leaves the old values.
            Dim objRow() As Object = fncFirstRow(mcnnMate, "SELECT HAJIME, SIME FROM SYSTM WHERE KAISYA = :kaisya", "kaisya", mudtSYSTM(0).mintKAISYA)
            If objRow Is Nothing Then Return False
            mudtSYSTM(0).mintHAJIME = CInt(objRow(0))
            mudtSYSTM(0).mintSIME = CInt(objRow(1))
            Return True
        End Function
    End Class
End Namespace

Namespace cls共通
    ''' <summary>パスワード入力：このプログラムでは作られるだけ</summary>
    Public Class mFrmPassWord
    End Class
End Namespace
