' Each test inserts its own rows through the SQL Server stand-in (App.config points CNS at it) and
' deletes them afterwards; all tests share one class so that getregnos sees only its own rows.
Public Class HallclassTests
    Implements IDisposable

    ''' <summary>
    ''' The ticket shows the 19-character regno in groups of 4, 5, 6 and 4, so "1234567890123456789"
    ''' appears as Grouped.
    ''' </summary>
    Private Const Regno As String = "1234567890123456789"
    Private Const Grouped As String = "1234 56789 012345 6789"
    ''' <summary>
    ''' xUnit builds a new instance for each test and disposes it afterwards, so each test gets a
    ''' fresh hallclass and a fresh regnos list.
    ''' </summary>
    Private ReadOnly hall As New hallticket.hallclass()
    ''' <summary>
    ''' The hallclass assembly's directory, where printhallea, printhalleo, printhalle and getregnos
    ''' are expected to write "&lt;regno&gt;.pdf".
    ''' </summary>
    Private ReadOnly folder As String = Path.GetDirectoryName(GetType(hallticket.hallclass).Assembly.Location)
    Private ReadOnly regnos As New List(Of String)

    ''' <summary>
    ''' Writes one hallticket row and its onlineac row, linked by sid "S" &amp; regno, which is also
    ''' the key Dispose deletes by. Omitting hmessage stores NULL. The default fcd starts with 1001
    ''' rather than 1007.
    ''' </summary>
    Private Sub Insert(ByVal regnoValue As String, Optional ByVal hmessage As String = Nothing, Optional ByVal fcd As String = "10011234")
        Using conn As New SqlConnection(Configuration.ConfigurationManager.AppSettings("CNS"))
            conn.Open()
            Dim cmd As New SqlCommand("insert into hallticket (regno, cname, tsid, hmessage, fcd, bcd) values (@regno, @cname, @tsid, @hmessage, @fcd, @bcd)", conn)
            cmd.Parameters.AddWithValue("@regno", regnoValue)
            cmd.Parameters.AddWithValue("@cname", "Asha Verma")
            cmd.Parameters.AddWithValue("@tsid", "S" & regnoValue)
            ' CObj gives If a common type with DBNull.Value, so a Nothing message is sent as NULL.
            cmd.Parameters.AddWithValue("@hmessage", If(CObj(hmessage), DBNull.Value))
            cmd.Parameters.AddWithValue("@fcd", fcd)
            cmd.Parameters.AddWithValue("@bcd", "20071234")
            cmd.ExecuteNonQuery()
            ' Without a column list, the values must follow the table's column order: sid,
            ' username, password, status.
            cmd = New SqlCommand("insert into onlineac values (@sid, @username, @password, @status)", conn)
            cmd.Parameters.AddWithValue("@sid", "S" & regnoValue)
            cmd.Parameters.AddWithValue("@username", "asha.v")
            cmd.Parameters.AddWithValue("@password", "pw-" & regnoValue)
            cmd.Parameters.AddWithValue("@status", "Active")
            cmd.ExecuteNonQuery()
        End Using
        ' The regno is recorded only after both inserts have run, so Dispose deletes just the rows
        ' that reached this line.
        regnos.Add(regnoValue)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Using conn As New SqlConnection(Configuration.ConfigurationManager.AppSettings("CNS"))
            conn.Open()
            For Each r In regnos
                ' Both deletes run as one batch per regno.
                Dim cmd As New SqlCommand("delete from hallticket where regno = @regno; delete from onlineac where sid = @sid", conn)
                cmd.Parameters.AddWithValue("@regno", r)
                cmd.Parameters.AddWithValue("@sid", "S" & r)
                cmd.ExecuteNonQuery()
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Joins the words of every page with single spaces, so multi-word phrases such as Grouped can
    ''' be found with Contains.
    ''' </summary>
    Private Shared Function PdfText(ByVal fname As String) As String
        Using doc = UglyToad.PdfPig.PdfDocument.Open(File.ReadAllBytes(fname))
            Return String.Join(" ", doc.GetPages().SelectMany(Function(page) page.GetWords()).Select(Function(word) word.Text))
        End Using
    End Function

    ''' <summary>
    ''' Lists every page's content operators in order. For example "m l l l h S BT" is move, three
    ''' lines, close path, stroke, then begin text.
    ''' </summary>
    Private Shared Function PdfOperators(ByVal fname As String) As String
        Using doc = UglyToad.PdfPig.PdfDocument.Open(File.ReadAllBytes(fname))
            Return String.Join(" ", doc.GetPages().SelectMany(Function(page) page.Operations).Select(Function(operation) operation.Operator))
        End Using
    End Function

    ' The PostgreSQL sessions behind the stand-in: one for each SqlClient connection ever open at once.
    Private Shared Function Sessions() As Integer
        Using conn As New SqlConnection(Configuration.ConfigurationManager.AppSettings("CNS"))
            conn.Open()
            ' This method's own connection is counted on every call, so two calls can be compared
            ' directly.
            Return CInt(New SqlCommand("select count(*) from pg_stat_activity where datname = 'agent'", conn).ExecuteScalar())
        End Using
    End Function

    ''' <summary>
    ''' A complete ticket shows the grouped regno, the candidate name from hallticket and the
    ''' password from onlineac, so both tables were read.
    ''' </summary>
    Private Shared Sub AssertTicket(ByVal text As String)
        Assert.Contains(Grouped, text)
        Assert.Contains("Asha Verma", text)
        Assert.Contains("pw-" & Regno, text)
    End Sub

    <Fact>
    Public Sub PrinthalleaReturnsThePathOfTheTicketBesideTheAssembly()
        Insert(Regno)
        Dim fname As String = hall.printhallea(Regno)
        ' Both sides go through GetFullPath, so a relative or differently written path to the same
        ' file still matches.
        Assert.Equal(Path.GetFullPath(Path.Combine(folder, Regno & ".pdf")), Path.GetFullPath(fname))
        AssertTicket(PdfText(fname))
    End Sub

    <Fact>
    Public Sub PrinthalleoAndPrinthalleWriteBesideTheAssemblyWhenCnsIsNotTheFixedServer()
        Insert(Regno)
        hall.printhalleo(Regno)
        AssertTicket(PdfText(Path.Combine(folder, Regno & ".pdf")))
        ' Deleting the file makes the next check read only what printhalle wrote.
        File.Delete(Path.Combine(folder, Regno & ".pdf"))
        hall.printhalle(Regno)
        AssertTicket(PdfText(Path.Combine(folder, Regno & ".pdf")))
    End Sub

    <Fact>
    Public Sub PrinthallWritesTheTempFolderTicketThenStartsTheViewer()
        Insert(Regno)
        ' Starting the viewer on a .pdf fails under Mono on Linux; the file is complete before it.
        Assert.Throws(Of ComponentModel.Win32Exception)(Sub() hall.printhall(Regno))
        Dim text As String = PdfText(Path.Combine(Path.GetTempPath(), Regno & ".pdf"))
        AssertTicket(text)
        ' An fcd without the 1007 prefix: the third account is fcd with 1001 turned into 1010.
        Assert.Contains("10101234", text)
        Assert.Contains("Zaldedor Infotech Pvt. Ltd.", text)
    End Sub

    <Fact>
    Public Sub PrinthallWithAn1007FcdNamesTheOtherBeneficiaryAndLeavesTheThirdAccountBlank()
        Insert(Regno, fcd:="10071234")
        Assert.Throws(Of ComponentModel.Win32Exception)(Sub() hall.printhall(Regno))
        Dim text As String = PdfText(Path.Combine(Path.GetTempPath(), Regno & ".pdf"))
        ' With fcd 10071234 there is no third account, so the 1001-to-1010 number and its
        ' beneficiary must both be absent.
        Assert.Contains("USA PELVOZA PVT. LTD. Fee Collection", text)
        Assert.DoesNotContain("Zaldedor", text)
        Assert.DoesNotContain("10101234", text)
    End Sub

    <Fact>
    Public Sub TicketsReturnEveryConnectionTheyOpen()
        Insert(Regno)
        ' This first call comes before the baseline is taken, so a connection it leaves behind is
        ' already counted. The later calls must then leave the count unchanged.
        hall.printhallea(Regno)
        Dim before As Integer = Sessions()
        hall.printhallea(Regno)
        hall.printhalleo(Regno)
        ' A failing viewer start must not keep a session open either.
        Assert.Throws(Of ComponentModel.Win32Exception)(Sub() hall.printhall(Regno))
        hall.getregnos()
        Assert.Equal(before, Sessions())
    End Sub

    ' A text object may not start inside a path, so the box is stroked before its note begins.
    <Fact>
    Public Sub ThePhotoBoxIsStrokedBeforeTheNoteInsideIt()
        Insert(Regno)
        Assert.Contains("m l l l h S BT", PdfOperators(hall.printhallea(Regno)))
        ' The same operator order is checked for the other two writers, which write beside the
        ' assembly.
        hall.printhalleo(Regno)
        Assert.Contains("m l l l h S BT", PdfOperators(Path.Combine(folder, Regno & ".pdf")))
        hall.printhalle(Regno)
        Assert.Contains("m l l l h S BT", PdfOperators(Path.Combine(folder, Regno & ".pdf")))
    End Sub

    <Fact>
    Public Sub GetregnosWritesOneTicketPerRow()
        Dim second As String = "9876543210987654321"
        Insert(Regno)
        Insert(second)
        ' The old files are removed first, so the later reads prove getregnos wrote them. On
        ' success it returns an empty string.
        File.Delete(Path.Combine(folder, Regno & ".pdf"))
        File.Delete(Path.Combine(folder, second & ".pdf"))
        Assert.Equal("", hall.getregnos())
        AssertTicket(PdfText(Path.Combine(folder, Regno & ".pdf")))
        ' Another grouping example: "9876543210987654321" becomes "9876 54321 098765 4321".
        Assert.Contains("9876 54321 098765 4321", PdfText(Path.Combine(folder, second & ".pdf")))
    End Sub

    <Fact>
    Public Sub StoredProceduresReturnTheirRowsAndConnectionsOpenAndClose()
        Insert(Regno)
        ' Passes when any row's first column equals the inserted regno.
        Assert.Contains(Regno, hall.getsdata("sp_getemails1").Rows.Cast(Of DataRow)().Select(Function(row) row(0).ToString()))
        Dim cmd As New SqlCommand()
        cmd.Parameters.AddWithValue("@sid", "S" & Regno)
        Dim account As DataTable = hall.getsdatap("sp_getonlineac", cmd)
        ' The procedure returns username, password and status for the given sid, in that order.
        Assert.Equal(New Object() {"asha.v", "pw-" & Regno, "Active"}, account.Rows(0).ItemArray)
        Dim conn As SqlConnection = hall.OpenConnection4()
        Assert.Equal(ConnectionState.Open, conn.State)
        hall.CloseConnection(conn)
        Assert.Equal(ConnectionState.Closed, conn.State)
    End Sub

    <Fact>
    Public Sub TheRemarksRowIsPrintedOnlyForANonEmptyHmessage()
        Insert(Regno, hmessage:="Bring your ID card")
        ' This second row has a NULL hmessage, which must leave out the Remarks row.
        Insert("9876543210987654321")
        Dim text As String = PdfText(hall.printhallea(Regno))
        Assert.Contains("Remarks", text)
        Assert.Contains("Bring your ID card", text)
        Assert.DoesNotContain("Remarks", PdfText(hall.printhallea("9876543210987654321")))
    End Sub

    <Fact>
    Public Sub ARegnoWithNoRowAnswersDetailsNotAvailableAndLeavesAnEmptyFile()
        Assert.Equal("Details not available.", hall.printhallea("0000000000000000000"))
        ' The file exists with zero length even though no row was found, so it is created before
        ' the lookup.
        Assert.Equal(0, New FileInfo(Path.Combine(folder, "0000000000000000000.pdf")).Length)
    End Sub

    <Fact>
    Public Sub ARegnoThatResolvesOutsideTheFolderIsRefused()
        ' A regno whose path leads out of folder gets the same message as a failed open, and no
        ' file appears in the parent directory.
        Assert.Equal("Error in opening file for writing. Please close pdf file if it is already open.", hall.printhallea("..\outside"))
        Assert.False(File.Exists(Path.Combine(Path.GetDirectoryName(folder), "outside.pdf")))
    End Sub

    <Fact>
    Public Sub ARegnoShorterThanNineteenCharactersThrows()
        Insert("12345")
        ' The row exists, but a regno shorter than 19 characters cannot be grouped, so the call
        ' throws instead of returning a message.
        Assert.Throws(Of ArgumentOutOfRangeException)(Function() hall.printhallea("12345"))
    End Sub
End Class
