Imports System.Data.OracleClient

''' <summary>What every master class holds: the connection in use and the shared clsCommDB.</summary>
Public MustInherit Class clsMasterBase
    Public mcnnMate As OracleConnection
    Public mobjcommDB As clsCommDB.mclsCommDB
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
        Public mintKAISYA As Integer
        Public mintCD As Integer
        Public mstrTENPO_Name As String

        '   (会社, 店舗) の名称を mstrTENPO_Name へ。無ければ False
        Public Function fncTENPO_Check() As Boolean
            Using cmd As New OracleCommand("SELECT NAME FROM TENPOMF WHERE KAISYA = :kaisya AND TENPO = :tenpo", mcnnMate)
                cmd.Parameters.AddWithValue("kaisya", mintKAISYA)
                cmd.Parameters.AddWithValue("tenpo", mintCD)
                Using rdr As OracleDataReader = cmd.ExecuteReader()
                    If Not rdr.Read() Then Return False
                    mstrTENPO_Name = rdr.GetString(0)
                End Using
            End Using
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
        Public mudtSYSTM(0) As SYSTMData

        Public Sub subシステム_Clear_All()
            ReDim mudtSYSTM(0)
        End Sub

        Public Function fncシステム_get() As Boolean
            Using cmd As New OracleCommand("SELECT HAJIME, SIME FROM SYSTM WHERE KAISYA = :kaisya", mcnnMate)
                cmd.Parameters.AddWithValue("kaisya", mudtSYSTM(0).mintKAISYA)
                Using rdr As OracleDataReader = cmd.ExecuteReader()
                    If Not rdr.Read() Then Return False
                    mudtSYSTM(0).mintHAJIME = rdr.GetInt32(0)
                    mudtSYSTM(0).mintSIME = rdr.GetInt32(1)
                End Using
            End Using
            Return True
        End Function
    End Class
End Namespace

Namespace cls共通
    ''' <summary>パスワード入力：このプログラムでは作られるだけ</summary>
    Public Class mFrmPassWord
    End Class
End Namespace
