' Stand-ins for the suite's master-data classes, which work against the "mate" database (PostgreSQL
' here, tables of db/schema.sql) through the connection the program hands them: the store,
' classification, department, operator, goods and postcode masters (only their connection is
' used), the system master, the name master, the customer master's dormant-customer query, the
' direct-mail printing and the two master forms of the suite.

Public Class MasterBase
    Public mcnnMate As NpgsqlConnection
    Public mobjcommDB As CommDB
End Class

Public Class Tenpo
    Inherits MasterBase
End Class

Public Class Bunri
    Inherits MasterBase
End Class

Public Class Bumon
    Inherits MasterBase
End Class

Public Class Tanto
    Inherits MasterBase
End Class

Public Class Syohn
    Inherits MasterBase
End Class

Public Class Zipmf
    Inherits MasterBase
End Class

Public Class FrmMs_Get
    Inherits Form
    Public mcnnMate As NpgsqlConnection
End Class

Public Class Frm集計明細
    Inherits Form
    Public gcnnMate As NpgsqlConnection
End Class

''' <summary>The system master: one row per company with the first month of the year and the closing day.</summary>
Public Class Systm
    Inherits MasterBase

    Public Structure udtSYSTM
        Public mintKAISYA As Integer
        Public mintHAJIME As Integer
        Public mintSIME As Integer
    End Structure
    Public mudtSYSTM() As udtSYSTM

    Public Sub subシステム_Clear_All()
        ReDim mudtSYSTM(0)
    End Sub

    Public Function fncシステム_get() As Boolean
        Using cmd As New NpgsqlCommand("SELECT hajime, sime FROM systm WHERE kaisya = @kaisya", mcnnMate)
            cmd.Parameters.AddWithValue("kaisya", mudtSYSTM(0).mintKAISYA)
            Using rdr As NpgsqlDataReader = cmd.ExecuteReader()
                If Not rdr.Read() Then Return False
                mudtSYSTM(0).mintHAJIME = rdr.GetInt32(0)
                mudtSYSTM(0).mintSIME = rdr.GetInt32(1)
                Return True
            End Using
        End Using
    End Function
End Class

''' <summary>The name master: names by main and sub code (main 22 holds the districts).</summary>
Public Class Sname
    Inherits MasterBase
    Public mintKaisya As Integer

    Public Function fncSQL_DataTable_Index_Get(ByVal dt As DataTable) As Boolean
        Using da As New NpgsqlDataAdapter("SELECT main AS ""MAIN"", sub AS ""SUB"", nm AS ""NM"", nm2 AS ""NM2"" FROM sname WHERE kaisya = @kaisya", mcnnMate)
            da.SelectCommand.Parameters.AddWithValue("kaisya", mintKaisya)
            da.Fill(dt)
        End Using
        Return True
    End Function
End Class

''' <summary>The customer master.</summary>
Public Class Kmf
    Inherits MasterBase
    Public mintKaisya As Integer

    Public Sub sub顧客_Clear_All()
        mintKaisya = 0
    End Sub

    ''' <summary>
    ''' The company's customers of home stores and districts in range whose last sale (yyyymmdd) is
    ''' not 0 and on or before intLastDate, longest dormant first.
    ''' </summary>
    Public Function fncSQL_休眠ﾘｽﾄ(ByVal intTenpoFrom As Integer, ByVal intTenpoTo As Integer, ByVal intChikuFrom As Integer, _
                                   ByVal intChikuTo As Integer, ByVal intLastDate As Integer, ByVal dt As DataTable) As Boolean
        Const strSQL As String = "SELECT k.kyaku_cd AS ""KYAKU_CD"", k.kyaku_nm AS ""KYAKU_NM"", k.addr1 AS ""ADDR1"", k.addr2 AS ""ADDR2""," & _
            " k.addr3 AS ""ADDR3"", trim(k.addr1) || trim(k.addr2) || trim(k.addr3) AS ""ADDR"", k.tel AS ""TEL"", k.k_tenpo AS ""K_TENPO""," & _
            " k.chiku_cd AS ""CHIKU_CD"", coalesce(s.nm, '') AS ""CHIKU_NM"", k.rank AS ""RANK"", k.udate AS ""UDATE""" & _
            " FROM kmf k LEFT JOIN sname s ON s.kaisya = k.kaisya AND s.main = 22 AND s.sub = k.chiku_cd" & _
            " WHERE k.kaisya = @kaisya AND k.k_tenpo BETWEEN @tenpo_from AND @tenpo_to AND k.chiku_cd BETWEEN @chiku_from AND @chiku_to" & _
            " AND k.udate <> 0 AND k.udate <= @udate ORDER BY k.udate, k.kyaku_cd"
        Using da As New NpgsqlDataAdapter(strSQL, mcnnMate)
            With da.SelectCommand.Parameters
                .AddWithValue("kaisya", mintKaisya)
                .AddWithValue("tenpo_from", intTenpoFrom)
                .AddWithValue("tenpo_to", intTenpoTo)
                .AddWithValue("chiku_from", intChikuFrom)
                .AddWithValue("chiku_to", intChikuTo)
                .AddWithValue("udate", intLastDate)
            End With
            da.Fill(dt)
        End Using
        Return True
    End Function
End Class

''' <summary>
''' Direct mail: one piece per customer (postcode, address and name from the customer master, the
''' title, operator and DM type), all pieces of a run printed as one job through the printer
''' stand-in of the report engine, to the printer of the settings.
''' </summary>
Public Class DM_Print
    Inherits MasterBase
    Public mHeaderTitle As String
    Public mlng担当者 As Long
    Public mintDMType As Integer
    Public mintKaisya As Integer
    Public mlngKyaku() As Long
    Public mintKyaku_Max As Integer

    Public Sub SubDM_print_GO()
        Dim doc As New DataDynamics.ActiveReports.Document.Document With {.PrinterName = mobjcommDB.Xml初期設定.Xmlプリンター}
        Using cmd As New NpgsqlCommand("SELECT zip, addr1, addr2, addr3, kyaku_nm FROM kmf WHERE kaisya = @kaisya AND kyaku_cd = @kyaku_cd", mobjcommDB.mcnnMate)
            cmd.Parameters.AddWithValue("kaisya", mintKaisya)
            cmd.Parameters.Add("kyaku_cd", NpgsqlTypes.NpgsqlDbType.Bigint)
            For intI As Integer = 0 To mintKyaku_Max - 1
                cmd.Parameters("kyaku_cd").Value = mlngKyaku(intI)
                Using rdr As NpgsqlDataReader = cmd.ExecuteReader()
                    If rdr.Read() Then
                        doc.Pages.Add("〒" & rdr.GetString(0) & vbCrLf & rdr.GetString(1).Trim & rdr.GetString(2).Trim & rdr.GetString(3).Trim & vbCrLf & vbCrLf & _
                                      rdr.GetString(4) & " 様" & vbCrLf & vbCrLf & mHeaderTitle & "  DM種別:" & mintDMType & "  担当者:" & Format(mlng担当者, "00000") & vbCrLf)
                    End If
                End Using
            Next
        End Using
        doc.Print()
    End Sub
End Class
