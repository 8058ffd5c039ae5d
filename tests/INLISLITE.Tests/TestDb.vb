Imports System.Reflection
Imports System.Windows.Forms
Imports INLISLITE
Imports MySql.Data.MySqlClient
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Points both connections at the stand-in databases made by stubs/setup.sh, empties them, and
''' runs Form1's own migration subs as its buttons do.
''' </summary>
Public Module TestDb

    Public Const OldDb As String = "inlislite_old"
    Public Const NewDb As String = "inlislite_new"

    Public Function SaveSettings(Path As String, Database As String, Optional Password As String = "inlislite") As String
        Dim Config As New DataTable
        Config.Columns.Add("ConfigName")
        Config.Columns.Add("ConfigValue")
        Config.Rows.Add("ServerName", "127.0.0.1")
        Config.Rows.Add("Port", "3306")
        Config.Rows.Add("DatabaseName", Database)
        Config.Rows.Add("UserName", "inlislite")
        Config.Rows.Add("Password", Password)
        Return CConfig.SaveApplicationConfig(Path, Config)
    End Function

    ''' <summary>Empties every table of both databases and sets both connections.</summary>
    Public Sub Reset()
        CApplication.IsShowErrorMessage = False
        SaveSettings(CApplication.ApplicationConnectionPathMySQL1, OldDb)
        SaveSettings(CApplication.ApplicationConnectionPathMySQL2, NewDb)
        CConnection.SetConnectionMySQL2(True)
        CConnection.SetConnectionMySQL1(True)
        For Each Database In {OldDb, NewDb}
            For Each Table As String In Column(Database, "SELECT table_name FROM information_schema.tables WHERE table_schema = DATABASE()")
                Exec(Database, "TRUNCATE TABLE `" & Table & "`")
            Next
        Next
    End Sub

    Public Sub Exec(Database As String, SQL As String)
        Using Connection As New MySqlConnection(ConnectionString(Database))
            Connection.Open()
            Call New MySqlCommand(SQL, Connection).ExecuteNonQuery()
        End Using
    End Sub

    Public Function Rows(Database As String, SQL As String) As DataTable
        Dim Result As New DataTable
        Using Connection As New MySqlConnection(ConnectionString(Database))
            Call New MySqlDataAdapter(SQL, Connection).Fill(Result)
        End Using
        Return Result
    End Function

    Public Function Column(Database As String, SQL As String) As List(Of String)
        Return Rows(Database, SQL).Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString).ToList
    End Function

    Public Function Scalar(Database As String, SQL As String) As String
        Dim Values = Column(Database, SQL)
        Return If(Values.Count = 0, Nothing, Values(0))
    End Function

    Private Function ConnectionString(Database As String) As String
        Return "Server=127.0.0.1;Port=3306;Database=" & Database & ";User Id=inlislite;Password=inlislite;Convert Zero Datetime=True;"
    End Function

    ''' <summary>A new main window with its Append Data and Skip Error boxes set.</summary>
    Public Function NewForm(Optional Append As Boolean = True, Optional SkipError As Boolean = True) As Form1
        Dim Form As New Form1
        CType(Form.Controls.Find("cbAppend", True)(0), CheckBox).Checked = Append
        CType(Form.Controls.Find("cbIsSkipError", True)(0), CheckBox).Checked = SkipError
        CApplication.IsShowErrorMessage = False
        Return Form
    End Function

    ''' <summary>Runs Form1's private subs in the order a button runs them.</summary>
    Public Sub Run(Form As Form1, ParamArray Subs As String())
        For Each Name In Subs
            GetType(Form1).GetMethod(Name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Form, Nothing)
        Next
    End Sub

    ''' <summary>
    ''' Runs one of Form1's event handlers as its click does, closes the message box it shows, and
    ''' gives that box's text (Mono keeps it in the box's msgbox_text field).
    ''' </summary>
    Public Function ClickAndReadMessage(Form As Form1, Handler As String) As String
        Dim Message As String = Nothing
        Dim Closer As New Timer With {.Interval = 100}
        AddHandler Closer.Tick, Sub()
                                    For Each Box As Form In Application.OpenForms.Cast(Of Form).Where(Function(f) Not TypeOf f Is Form1).ToList
                                        Message = Box.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)?.GetValue(Box)
                                        Box.Close()
                                    Next
                                End Sub
        Closer.Start()
        GetType(Form1).GetMethod(Handler, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Form, {Nothing, Nothing})
        Closer.Stop()
        Return Message
    End Function

    ''' <summary>The text of the day's log file.</summary>
    Public Function TodaysLog() As String
        Return IO.File.ReadAllText(IO.Path.Combine(CApplication.LogPath, Format(Now.Date, "yyyyMMdd") & "." & CApplication.LogExt))
    End Function

    Public Function LogText(Form As Form1) As String
        Return Form.Controls.Find("rtbInfo", True)(0).Text
    End Function

End Module
