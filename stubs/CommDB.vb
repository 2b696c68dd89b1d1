' Stand-in for the suite's common class (gobjCommDB): start and end of a program with its settings
' file, the connection to the "mate" database (PostgreSQL here), the server's date and time, the
' message table and the save-file dialog that CSV and PDF output share.
Imports System.Xml.Serialization

''' <summary>The settings file INI\初期設定.xml, every value as a string.</summary>
Public Class Xml初期設定Data
    Public Xml会社 As String
    Public Xml店舗 As String
    Public Xml名称 As String
    Public Xml端末 As String
    Public Xml端末名称 As String
    Public Xml担当者 As String
    Public Xml複数起動 As String
    Public Xmlオラクル As String
    Public XmlCSV_READ_PATH As String
    Public XmlCSV_READ_PATHLast As String
    Public XmlCSV_READ_Last As String
    Public XmlCSV_WRITE_PATH As String
    Public XmlCSV_WRITE_PATHLast As String
    Public XmlCSV_WRITE_Last As String
    Public XmlEXCEL_PATH As String
    Public XmlPDF_PATH As String
    Public XmlLOG_PATH As String
    Public XmlLOG As String
    Public Xml端末Level As String
    Public Xml担当Level As String
    Public XmlメンテMode As String
    Public Xml実行チェック As String
    Public XmlSuperPassWord As String
    Public XmlPrintNo As String
    Public Xml検索 As String
    Public Xml処理店舗 As String
    Public Xmlプリンター As String
    Public Xml週開始曜日 As String
    Public XmlTotalPage As String
    Public XmlDMType As String
End Class

Public Class CommDB
    Public mstrPATH As String
    Public Xml初期設定 As New Xml初期設定Data
    Public mcnnMate As NpgsqlConnection
    Public mintSYSDATE As Integer
    Public mintSYSDATE_Time As Integer
    Public mstrMsg_1 As String
    Public mintPrintSEQ_999 As Integer

    Public mstrCSV_Write_Title As String
    Public mstrCSV_Write_Path As String
    Public mstrCSV_Write_Name As String
    Public mstrCSV_Write_Filter As String
    Public mstrCSV_Write_Filter_Chk As String
    Public mstrCSV_Write_File_Name As String
    Public mintCSV_Write_Status As Integer
    ''' <summary>
    ''' Only a test sets this: the dialog's answer instead of the dialog, "" for cancel. A run of the
    ''' program leaves it Nothing and gets the dialog.
    ''' </summary>
    Public mstrTest_File_Name As String

    Private Shift_JIS As Encoding = Encoding.GetEncoding("Shift_JIS")
    Private serializer As New XmlSerializer(GetType(Xml初期設定Data))

    Private ReadOnly Property mstrIniFile As String
        Get
            Return Path.Combine(mstrPATH, "INI", "初期設定.xml")
        End Get
    End Property

    Public Function pfc共通開始(ByVal obj As Object) As Boolean
        Try
            Using sr As New StreamReader(mstrIniFile, Shift_JIS)
                Xml初期設定 = CType(serializer.Deserialize(sr), Xml初期設定Data)
            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Sub psb共通終了()
        Using sw As New StreamWriter(mstrIniFile, False, Shift_JIS)
            serializer.Serialize(sw, Xml初期設定)
        End Using
    End Sub

    Public Function pfcDBOpen() As Boolean
        Try
            mcnnMate = New NpgsqlConnection(Xml初期設定.Xmlオラクル)
            mcnnMate.Open()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Sub pfcGetSysdate()
        Using cmd As New NpgsqlCommand("SELECT to_char(now(), 'YYYYMMDD'), to_char(now(), 'HH24MISS')", mcnnMate), rdr As NpgsqlDataReader = cmd.ExecuteReader()
            rdr.Read()
            mintSYSDATE = CInt(rdr.GetString(0))
            mintSYSDATE_Time = CInt(rdr.GetString(1))
        End Using
    End Sub

    Public Function FncGET_MSG(ByVal intFrom As Integer, ByVal intTo As Integer) As Boolean
        Using cmd As New NpgsqlCommand("SELECT msg FROM msg WHERE msg_no = @msg_no", mcnnMate)
            cmd.Parameters.AddWithValue("msg_no", intFrom)
            Dim objMsg As Object = cmd.ExecuteScalar()
            If objMsg Is Nothing Then Return False
            mstrMsg_1 = CStr(objMsg)
            Return True
        End Using
    End Function

    ''' <summary>Status 0 chosen and writable, 1 cancelled, 2 the file can't be written, 9 other error.</summary>
    Public Function pfcCSV_Write_Main() As Integer
        Dim strFile As String = mstrTest_File_Name
        mstrCSV_Write_File_Name = ""
        Try
            If strFile Is Nothing Then
                Using dlg As New SaveFileDialog With {.Title = mstrCSV_Write_Title, .InitialDirectory = mstrCSV_Write_Path, _
                                                      .FileName = mstrCSV_Write_Name, .Filter = mstrCSV_Write_Filter}
                    strFile = If(dlg.ShowDialog() = DialogResult.OK, dlg.FileName, "")
                End Using
            End If
            If strFile = "" Then
                mintCSV_Write_Status = 1
            Else
                If Not strFile.EndsWith(mstrCSV_Write_Filter_Chk, StringComparison.OrdinalIgnoreCase) Then strFile &= mstrCSV_Write_Filter_Chk
                Using stm As New FileStream(strFile, FileMode.Append, FileAccess.Write)
                End Using
                mstrCSV_Write_File_Name = strFile
                mstrCSV_Write_Path = Path.GetDirectoryName(strFile)
                mintCSV_Write_Status = 0
            End If
        Catch ex As IOException
            mintCSV_Write_Status = 2
        Catch ex As UnauthorizedAccessException
            mintCSV_Write_Status = 2
        Catch ex As Exception
            mintCSV_Write_Status = 9
        End Try
        Return mintCSV_Write_Status
    End Function

    Public Function pfcCSV_Write_Item(ByVal strPGMID As String, ByVal blnAppend As Boolean, ByVal strText As String) As Boolean
        Try
            Using sw As New StreamWriter(mstrCSV_Write_File_Name, blnAppend, Shift_JIS)
                sw.WriteLine(strText)
            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Sub psbSleep(ByVal intMilliSeconds As Integer)
        Threading.Thread.Sleep(intMilliSeconds)
    End Sub
End Class
