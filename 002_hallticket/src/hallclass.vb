' Builds A4 hall-ticket-cum-fee-receipt PDFs for one registration number with iTextSharp, and runs
' stored procedures into DataTables. Each print method follows the same path. It picks an output
' folder, checks with IsInFolder that the target file resolves inside it, and deletes any old
' copy. It then binds a Document to a FileStream through PdfWriter, reads a row from f_hallticket
' and a login row from sp_getonlineac, and builds every section as nested PdfPTables inside one
' outer single-column table. Only then does it open, fill and close the document. getregnos drives
' printhalle over the rows of a stored procedure. Every query uses the CNS connection string,
' which also decides the output folder and whether the finished file is opened.
Imports System.Data.SqlClient
Imports iTextSharp.text.pdf
Imports iTextSharp.text
Imports System.IO
''' <summary>
''' Each print call creates its own Document, FileStream, writer and connections, so calls share no
''' PDF state. Two calls that resolve to the same folder and regno do target the same file name, and
''' the later call deletes the earlier file.
''' </summary>
Public Class hallclass
    Dim stregno As String = ""
    Dim scheduleid As String = ""
    Dim pdffname As String
    Dim fpath As String = ""
    ''' <summary>
    ''' Used by every query here. printhalleo and printhalle also search it for the server address
    ''' to pick the output folder and decide whether to open the viewer, so changing the host
    ''' changes that too. It is read from the host program's appSettings key CNS, falling back to
    ''' this literal.
    ''' </summary>
    Dim CNS As String = If(ConfigurationManager.AppSettings("CNS"), "Server=203.0.113.10,21443;Database=Agent;User ID=<db-user>;Password=<db-password>;")
    ''' <summary>
    ''' Any failure of Open is caught and dropped, so the caller may receive a connection that is
    ''' still closed. The print methods pass it straight to SqlDataAdapter.Fill, which opens a
    ''' closed connection itself and closes it afterwards. A lasting failure therefore surfaces
    ''' there as an exception rather than here.
    ''' </summary>
    Public Function OpenConnection4() As SqlConnection
        Dim conn As SqlConnection = New SqlConnection(CNS)
        Try
            conn.Open()
        Catch ex As System.Exception

        End Try
        ' The connection is returned open or closed; the caller owns it and must close it, which
        ' the print methods do through CloseConnection.
        Return conn
    End Function
    ''' <summary>
    ''' Closes the connection only if it is currently open. A connection that OpenConnection4 failed
    ''' to open, or that Fill has already closed, passes through unchanged. The connection is closed
    ''' but not disposed.
    ''' </summary>
    Public Sub CloseConnection(ByVal conn As SqlConnection)
        If conn.State = ConnectionState.Open Then
            conn.Close()
        End If
    End Sub
    ''' <summary>
    ''' Runs a parameterless stored procedure named by sp_name and returns its result as a
    ''' DataTable. sp_name has no declared type, so the call relies on late binding. getregnos
    ''' checks whether the returned table has any rows.
    ''' </summary>
    Public Function getsdata(ByVal sp_name) As DataTable
        Dim sconn As New SqlConnection(CNS)
        ' The connection is opened before Fill, so Fill leaves it open and the Finally block must
        ' close it, including when the procedure throws. If Open itself fails, the exception
        ' leaves the method before the Try.
        sconn.Open()
        Dim sdata As New SqlDataAdapter
        Dim sdt As New DataTable
        Dim scmd As New SqlCommand
        scmd.CommandType = CommandType.StoredProcedure
        scmd.CommandText = sp_name
        scmd.Connection = sconn
        sdata = New SqlDataAdapter(scmd)
        Try
            sdata.Fill(sdt)
        Finally
            scmd.Dispose()
            sconn.Close()
        End Try
        Return sdt
    End Function
    ''' <summary>
    ''' Takes a SqlCommand that the caller has built with its parameters, then overwrites its
    ''' command type, text, connection and timeout. cmd is disposed in the Finally block, so the
    ''' caller needs a fresh command for each call. cmd is untyped, so an object without these
    ''' members fails only at run time.
    ''' </summary>
    Public Function getsdatap(ByVal sp_name, ByVal cmd) As DataTable


        Dim sconn As New SqlConnection(CNS)
        sconn.Open()
        Dim sdata As New SqlDataAdapter
        Dim sdt As New DataTable


        cmd.CommandType = CommandType.StoredProcedure
        cmd.CommandText = sp_name
        cmd.Connection = sconn
        ' CommandTimeout is in seconds; this allows 200 seconds instead of the default 30.
        cmd.CommandTimeout = 200
        sdata = New SqlDataAdapter(cmd)
        Try
            sdata.Fill(sdt)
        Finally
            cmd.Dispose()
            sconn.Close()
        End Try
        Return sdt
    End Function
    ''' <summary>
    ''' Renders a Code 128 barcode with checksum as a SkiaSharp bitmap and wraps it, PNG-encoded, as
    ''' an iTextSharp image.
    ''' </summary>
    Private Shared Function CreateBarcodeImage(ByVal barcodeText As String) As Image


        ' Code 128 with GenerateChecksum appends a check character to the encoded bars. AltText
        ' makes the printed text under the bars read barcodeText exactly.
        Dim bc As New Barcode128()
        bc.ChecksumText = True
        bc.GenerateChecksum = True
        bc.StartStopText = True
        bc.Code = barcodeText
        bc.AltText = barcodeText
        bc.GenerateChecksum = True
        ' BarHeight is in points. AddBarCode puts this image in a cell with a 30-point fixed
        ' height and 5 points of top padding, so keep the two values in step when changing either.
        bc.BarHeight = 20 'Adjust this value as needed
        ' CreateDrawingImage draws black bars on a white background.
        Dim bm = bc.CreateDrawingImage(System.Drawing.Color.Black, System.Drawing.Color.White)


        ' The encoded bitmap becomes an iTextSharp Image that a PdfPCell can hold directly.
        Return Image.GetInstance(bm, SkiaSharp.SKEncodedImageFormat.Png, 100)
    End Function
    ''' <summary>
    ''' Places the barcode in one cell spanning colspan columns. bordersize goes into Border, which
    ''' iTextSharp reads as a bit mask (1 top, 2 bottom, 4 left, 8 right), so 0 gives no edge and 15
    ''' a full box.
    ''' </summary>
    Private Shared Sub AddBarCode(ByVal table As PdfPTable, ByVal BarcodeText As String, ByVal colspan As Integer, ByVal bordersize As Integer)
        ' Constructs the cell for the barcode and sets its colspan 
        Dim myimage As Image = CreateBarcodeImage(BarcodeText)
        Dim cell As New PdfPCell(myimage)
        ' With FixedHeight set, the row takes 30 points whatever the image needs.
        cell.FixedHeight = 30
        cell.PaddingTop = 5
        cell.PaddingRight = 40
        ' The 95-point left and 40-point right padding take 135 points from the cell width, so in
        ' a narrow table little room is left for the image.
        cell.PaddingLeft = 95
        cell.HorizontalAlignment = 0 ' as int to avoid obsolete warning
        cell.VerticalAlignment = 2 ' as int to avoid obsolete warning
        cell.Border = bordersize
        cell.Colspan = colspan
        table.AddCell(cell)
    End Sub
    ''' <summary>
    ''' Writes the receipt-style ticket for regno into the user's temp folder and then opens it.
    ''' Unlike the other print methods, it has a four-column summary of 18 fields, no logo row at
    ''' the top and no instructions or photo box, and it ends with the fl.jpg banner. Problems
    ''' before the query only set the local errmsg and jump to label 101, so a caller sees nothing.
    ''' Exceptions from the database calls, regno splitting or image loading leave the method.
    ''' </summary>
    Public Sub printhall(ByVal regno As String)
        Dim errmsg As String = ""



        Dim strpath As String
        ' GetTempPath ends with a separator, so the file name is appended directly. For example, a
        ' temp folder of C:\Temp\ and regno ABC gives C:\Temp\ABC.pdf.
        strpath = System.IO.Path.GetTempPath()
        strpath = Replace(strpath, "file:\", "")
        Dim fname As String = strpath + regno + ".pdf"
        ' A regno containing separators or .. segments can make fname resolve outside strpath. For
        ' example, ..\x resolves to the temp folder's parent, fails this check and ends the method
        ' before any file is touched.
        If Not IsInFolder(strpath, fname) Then
            errmsg = "Error in opening file for writing. Please close pdf file if it is already open."
            GoTo 101
        End If
        ' If a viewer still holds the old file, DeleteFile throws and the exception leaves the
        ' method. The Try below covers only the creation of the stream and writer.
        If My.Computer.FileSystem.FileExists(fname) Then
            My.Computer.FileSystem.DeleteFile(fname)
        End If
        ' A4 with margins of 5 left, 5 right, 25 top and 5 bottom, in points. The document is
        ' opened only after every table is built, so the query and layout finish before a page
        ' exists.
        Dim doc As New Document(PageSize.A4, 5.0F, 5.0F, 25.0F, 5.0F)
        ' Creates the PdfWriter
        Dim oWrite
        Dim oFs As FileStream
        Try

            ' FileMode.Create creates or truncates, so the file exists on disk from here even if
            ' the lookup finds no row.
            oFs = New FileStream(fname, FileMode.Create, FileAccess.Write)

            ' GetInstance ties doc to oFs, so whatever is added after doc.Open goes into this
            ' file.
            oWrite = PdfWriter.GetInstance(doc, oFs)


        Catch ex As Exception

            errmsg = "Error in opening file for writing. Please close pdf file if it is already open."
            GoTo 101

        End Try

        Dim conn As New SqlConnection(CNS)

        conn.Open()

        Dim dt As New DataTable
        Dim ds As New DataSet
        ' f_hallticket is queried as a table-valued function. regno is sent as a parameter value,
        ' not spliced into the SQL text.
        Dim Sql As String = "select * from f_hallticket (@regno)"
        ' The adapter is given conn, already open, so Fill leaves it open until the Close below.
        Dim da As SqlDataAdapter = New SqlDataAdapter(Sql, conn)
        da.SelectCommand.Parameters.AddWithValue("@regno", regno)
        da.SelectCommand.CommandType = CommandType.Text
        ' 500 seconds for the lookup.
        da.SelectCommand.CommandTimeout = 500
        da.Fill(dt)
        conn.Close()
        ' Only row 0 is used and any further rows are ignored. With no rows the document is never
        ' opened, so the file created above is closed empty.
        If dt.Rows.Count = 0 Then
            errmsg = "Details not available."
            oFs.Close()

        Else

            Dim doc1 As New Document(PageSize.A4, 10.0F, 10.0F, 5.0F, 5.0F)

            ' tableimg is the single outer column. Each section below joins it as a nested table
            ' or a cell, and it reaches doc in one Add after doc.Open. WidthPercentage 100 spreads
            ' it across the full space between the margins.
            Dim tableimg As New PdfPTable(1)
            tableimg.WidthPercentage = 100
            tableimg.DefaultCell.BorderWidth = 0
            tableimg.DefaultCell.Border = 0

            Dim table As New PdfPTable(1)

            ' Font style 1 is bold, and the RGB value gives a dark red. HorizontalAlignment 1
            ' centres the heading.
            Dim phhdr As New Phrase("Hall Ticket cum Test Fee Receipt", FontFactory.GetFont("calibri", 11, 1, New Color(196, 23, 27)))
            Dim hcellhdr As New PdfPCell(phhdr)
            hcellhdr.Border = 0
            hcellhdr.HorizontalAlignment = 1
            tableimg.AddCell(hcellhdr)

            Dim feespwidth As Single()
            feespwidth = New Single(3) {85, 120, 85, 160}

            Dim dt1 As New DataTable

            Dim dt2 As New DataTable
            Dim sqlparam(0) As SqlParameter



            ' bhead and blist are parallel: blist(i) is printed beside bhead(i), so an entry added
            ' to one needs a matching entry at the same index in the other. The 18 pairs fill
            ' table1 as nine rows of label, value, label, value.
            Dim bhead As String() = {"Name of the Student", "Reference", "Registration No.", "Test Fee", "Program", "Tax / Ed. Cess", "Test Date", "Form Number", "Test Centre", "Amount Collected", "Reg. Centre", "Mode of Payment", "Date of Regn.", "Regn. Mode", "Service Tax Regn. No.", "Regby/Remark", "Studycentre Opted", "Student ID"}
            Dim blist(bhead.Length - 1) As String

            ' ToString on a DBNull column gives an empty string, so a missing value prints as a
            ' blank cell rather than failing.
            blist(0) = dt.Rows(0).Item("cname").ToString
            blist(1) = dt.Rows(0).Item("ackno").ToString
            blist(2) = dt.Rows(0).Item("regno").ToString
            blist(3) = dt.Rows(0).Item("feepart").ToString

            ' Program names longer than 60 characters are cut. A 75-character name keeps
            ' characters 0 to 59 and loses the last 15.
            If dt.Rows(0).Item("psname").ToString.Length > 60 Then
                blist(4) = dt.Rows(0).Item("psname").ToString.Substring(0, 60)
            Else
                blist(4) = dt.Rows(0).Item("psname").ToString

            End If

            blist(5) = dt.Rows(0).Item("taxpart").ToString
            ' Dates and numbers are turned into text with ToString, so their format follows the
            ' culture of the running process.
            blist(6) = dt.Rows(0).Item("tdate").ToString
            blist(7) = dt.Rows(0).Item("formno").ToString
            blist(8) = dt.Rows(0).Item("tcsname").ToString
            blist(9) = dt.Rows(0).Item("testfee").ToString
            blist(10) = dt.Rows(0).Item("rcsname").ToString
            blist(11) = dt.Rows(0).Item("mode").ToString
            blist(12) = dt.Rows(0).Item("dateregd").ToString
            blist(13) = dt.Rows(0).Item("regmode").ToString

            blist(14) = dt.Rows(0).Item("strno").ToString
            blist(15) = dt.Rows(0).Item("regby").ToString
            blist(16) = dt.Rows(0).Item("sscentre").ToString
            blist(17) = dt.Rows(0).Item("tsid").ToString

            Dim table1 As New PdfPTable(4)
            ' The array sets relative column widths of 20:45:15:20 for label, value, label, value.
            ' Nested in tableimg, the table takes the width of its cell.
            table1.SetTotalWidth(New Single() {20, 45, 15, 20})
            Dim cell33 As PdfPCell
            For cnt As Integer = 0 To bhead.Length - 1
                Dim ph33 As Phrase
                ' Labels are bold (style 1) and values are normal (style 0), both at 8 points.
                ph33 = New Phrase(bhead(cnt), FontFactory.GetFont("calibri", 8, 1, Color.BLACK))
                cell33 = New PdfPCell(ph33)
                cell33.Border = 0
                cell33.HorizontalAlignment = 0 ' align the cell contents to the left
                table1.AddCell(cell33)
                Dim ph As Phrase
                ph = New Phrase(blist(cnt), FontFactory.GetFont("calibri", 8, 0, Color.BLACK))
                Dim cell As New PdfPCell(ph)
                cell.HorizontalAlignment = 0 ' align the cell contents to the left
                cell.Border = 0
                table1.AddCell(cell)
            Next
            tableimg.AddCell(table1)

            ' Six label and value pairs, all empty, go into a one-column table, giving twelve
            ' blank rows that only add vertical space before the fee block. Putting text into
            ' bhead1 or bhead2 fills those rows.
            Dim table3 As New PdfPTable(1)
            table3.SetTotalWidth(New Single() {100})
            Dim cell51 As PdfPCell
            Dim bhead1 As String() = {"", "", "", "", "", ""}

            Dim bhead2 As String() = {"", "", "", "", "", ""}


            For cnt As Integer = 0 To bhead1.Length - 1
                Dim ph53 As Phrase
                ph53 = New Phrase(bhead1(cnt), FontFactory.GetFont("calibri", 8, 1, Color.BLACK))
                cell51 = New PdfPCell(ph53)
                cell51.Border = 0
                cell51.HorizontalAlignment = 0 ' align the cell contents to the left
                table3.AddCell(cell51)
                Dim ph5 As Phrase
                ph5 = New Phrase(bhead2(cnt), FontFactory.GetFont("calibri", 8, 0, Color.BLACK))
                Dim cell5 As New PdfPCell(ph5)
                cell5.HorizontalAlignment = 0 ' align the cell contents to the left
                cell5.Border = 0
                table3.AddCell(cell5)
            Next
            tableimg.AddCell(table3)


            ' The fee block is seven label and value rows with relative widths of 20:80.
            Dim table4 As New PdfPTable(2)
            table4.SetTotalWidth(New Single() {20, 80})
            Dim cell4 As PdfPCell
            Dim bh(6) As String
            Dim bl(bh.Length - 1) As String

            bh(0) = "Test fee "
            bh(1) = "Service tax & cess"
            bh(2) = "Amount collected"
            bh(3) = "Service tax Regn. No"
            bh(4) = "Registration centre"
            bh(5) = "Mode of payment"
            bh(6) = "Registration number"

            ' Amounts are wrapped as INR value /-, so a feepart of 500 prints as INR 500 /-.
            bl(0) = "INR " + dt.Rows(0).Item("feepart").ToString + " /-"
            bl(1) = "INR " + dt.Rows(0).Item("taxpart").ToString + " /-"
            bl(2) = "INR " + dt.Rows(0).Item("testfee").ToString + " /-"
            bl(3) = dt.Rows(0).Item("strno").ToString
            bl(4) = dt.Rows(0).Item("rcname").ToString
            bl(5) = dt.Rows(0).Item("mode").ToString
            ' Splits the stored regno into groups of 4, 5, 6 and 4 characters, so
            ' 1234567890123456789 prints as 1234 56789 012345 6789. Characters after the 19th are
            ' dropped. A value shorter than 19 characters makes Substring throw, which ends the
            ' method.
            bl(6) = dt.Rows(0).Item("regno").ToString.Substring(0, 4) + " " + dt.Rows(0).Item("regno").ToString.Substring(4, 5) + " " + dt.Rows(0).Item("regno").ToString.Substring(9, 6) + " " + dt.Rows(0).Item("regno").ToString.Substring(15, 4)

            ' fsize is the base size for the fee block, the details table and the payment table.
            Dim fsize As Integer = 8
            For cnt As Integer = 0 To bh.Length - 1
                Dim ph3 As Phrase
                ph3 = New Phrase(bh(cnt), FontFactory.GetFont("calibri", fsize, 0, Color.BLACK))
                cell4 = New PdfPCell(ph3)
                cell4.Border = 0
                cell4.HorizontalAlignment = 0 ' align the cell contents to the left
                table4.AddCell(cell4)
                Dim ph4 As New Phrase
                ' Only the last row, the grouped registration number, is set in 11-point bold
                ' (fsize + 3) so it stands out.
                If cnt = 6 Then
                    ph4 = New Phrase(bl(cnt), FontFactory.GetFont("calibri", fsize + 3, 1, Color.BLACK))
                Else
                    ph4 = New Phrase(bl(cnt), FontFactory.GetFont("calibri", fsize, 0, Color.BLACK))
                End If
                Dim cell8 As New PdfPCell(ph4)
                cell8.HorizontalAlignment = 0 ' align the cell contents to the left
                cell8.Border = 0
                table4.AddCell(cell8)
            Next
            tableimg.AddCell(table4)

            ' head and list are parallel arrays of 23 entries, with list(i) printed beside
            ' head(i). Indices 18 to 21 have blank labels. Entry 18 carries the Session 1 /
            ' Session 2 caption under the OMR row, and 19 to 21 are empty rows for writing.
            Dim head(22) As String
            Dim list(head.Length - 1) As String

            head(0) = "Name of the Student"
            head(1) = "SID"
            head(2) = "UserName"
            head(3) = "Password"
            head(4) = "Profile Status"
            head(5) = "Address"
            head(6) = "E-Mail ID"
            head(7) = "Program Opted for"
            head(8) = "Test Centre"
            head(9) = "Studycentre Opted"
            head(10) = "Test Date"
            head(11) = "Exam Schedule"
            head(12) = "Reporting Time"
            head(13) = "Type of Test"
            head(14) = "Registration Time"
            head(15) = "Controlling SOLRENOR Centre"
            head(16) = "Sample Papers "
            head(17) = "OMR sheet numbers"

            head(18) = ""
            head(19) = ""
            head(20) = ""
            head(21) = ""

            head(22) = "Remarks"

            list(0) = dt.Rows(0).Item("cname").ToString
            list(1) = dt.Rows(0).Item("tsid").ToString

            Dim dt5 As New DataTable

            ' The results of sp_getonlineac are read by column position. The first three columns
            ' of its first row fill UserName, Password and Profile Status, so reordering the
            ' procedure's columns changes what is printed.
            Dim sqlcmdo As New SqlCommand("sp_getonlineac")
            sqlcmdo.CommandType = CommandType.StoredProcedure
            sqlcmdo.Parameters.Clear()
            ' For an NVarChar parameter of size 20, a longer tsid value is cut to 20 characters
            ' when sent.
            Dim spar10 As New SqlParameter("@sid", SqlDbType.NVarChar, 20)
            spar10.Direction = ParameterDirection.Input
            spar10.Value = dt.Rows(0).Item("tsid").ToString
            sqlcmdo.Parameters.Add(spar10)
            da = New SqlDataAdapter(sqlcmdo)
            ' The connection comes from OpenConnection4. If it could not open, Fill tries again
            ' and throws on failure.
            sqlcmdo.Connection = OpenConnection4()
            da.Fill(dt5)
            CloseConnection(sqlcmdo.Connection)
            ' When there is no login row, the three account fields print blank instead of stopping
            ' the ticket.
            If dt5.Rows.Count > 0 Then
                list(2) = dt5.Rows(0).Item(0).ToString
                list(3) = dt5.Rows(0).Item(1).ToString
                list(4) = dt5.Rows(0).Item(2).ToString
            Else
                list(2) = ""
                list(3) = ""
                list(4) = ""

            End If
            list(5) = dt.Rows(0).Item("taddress").ToString
            list(6) = dt.Rows(0).Item("mailid").ToString
            list(7) = dt.Rows(0).Item("pname").ToString
            list(8) = dt.Rows(0).Item("tcname").ToString
            list(9) = dt.Rows(0).Item("sscentre").ToString
            list(10) = dt.Rows(0).Item("tdate").ToString
            list(11) = dt.Rows(0).Item("testplan").ToString
            ' Entries 12, 17 and 18 are fixed text, not database columns.
            list(12) = "45 Minutes Before The First Examination"
            list(13) = dt.Rows(0).Item("testtype").ToString
            list(14) = dt.Rows(0).Item("dateregd").ToString
            list(15) = dt.Rows(0).Item("ccname").ToString
            list(16) = dt.Rows(0).Item("samplelink").ToString
            list(17) = "Please make a note of your OMR number(s) given to you during the test"
            list(18) = " Session 1                                        Session 2"
            list(19) = ""
            list(20) = ""
            list(21) = ""
            list(22) = dt.Rows(0).Item("hmessage").ToString

            Dim table5 As New PdfPTable(2)
            table5.SetTotalWidth(New Single() {20, 80})

            Dim hcnt As Integer = 0

            ' With a non-empty hmessage, hcnt is 22 and all 23 rows print. With an empty one, hcnt
            ' is 21 and the Remarks row at index 22 is left out. This works only while Remarks
            ' stays the last entry of head.
            If Not dt.Rows(0).Item("hmessage").ToString = "" Then

                hcnt = head.Length - 1
            Else
                hcnt = head.Length - 2
            End If

            For cnt As Integer = 0 To hcnt
                Dim ph5 As Phrase
                ph5 = New Phrase(head(cnt), FontFactory.GetFont("calibri", fsize, 0, Color.BLACK))
                Dim cell5 As New PdfPCell(ph5)
                cell5.Border = 0
                cell5.HorizontalAlignment = 0 ' align the cell contents to the left
                table5.AddCell(cell5)
                Dim ph6 As Phrase
                ph6 = New Phrase(list(cnt), FontFactory.GetFont("calibri", fsize, 0, Color.BLACK))
                Dim cell6 As New PdfPCell(ph6)
                cell6.HorizontalAlignment = 0 ' align the cell contents to the left
                cell6.Border = 0
                table5.AddCell(cell6)

            Next
            tableimg.AddCell(table5)

            ' The payment table has four columns with relative widths of 19:27:27:27. Its first
            ' cell spans all four as a caption.
            Dim table8 As New PdfPTable(4)
            table8.SetTotalWidth(New Single() {19, 27, 27, 27})

            Dim cell22 As New PdfPCell(New Phrase("Details for making the fee payment through NEFT for Enrollment in SOLRENOR ( After the Test Result is declared)", FontFactory.GetFont("calibri", fsize, 0, Color.BLACK)))
            cell22.Colspan = 4
            cell22.Border = 0
            table8.AddCell(cell22)

            Dim bnk As String = ""
            Dim benefhead As String = ""
            Dim benefname As String = ""
            Dim nbenefname As String = ""
            ' The first four characters of fcd choose the beneficiary names and the third account
            ' number. With the prefix 1007, bnk stays empty, so the third account cell and the
            ' last beneficiary cell are blank. An fcd shorter than four characters makes Substring
            ' throw.
            If dt.Rows(0).Item("fcd").ToString.Substring(0, 4) = "1007" Then
                benefname = "USA PELVOZA PVT. LTD. Fee Collection A/c"
                nbenefname = "USA PELVOZA PVT. LTD. Books Collection A/c"
                benefhead = ""
            Else
                ' Replace changes every 1001 in fcd to 1010, so 1001X1001 becomes 1010X1010. An
                ' fcd without 1001 is copied unchanged.
                bnk = Replace(dt.Rows(0).Item("fcd").ToString, "1001", "1010")
                benefhead = "Zaldedor Infotech Pvt. Ltd."
                benefname = "SOLRENOR LTD Fee Collection AC"
                nbenefname = "SOLRENOR LTD Books Collection AC"
            End If

            ' barray fills the four-column table row by row. First comes a header row (a blank
            ' cell, then three fee headings), then the A/C Number row with fcd, bcd and bnk, then
            ' the beneficiary row. Each account and name must stay under the heading at the same
            ' column position.
            Dim barray(11) As String
            barray(0) = ""

            barray(1) = "Course Fee"
            barray(2) = "Books and Study Material Price"
            barray(3) = "MyPAT Online Test Series Fee"

            barray(4) = "A/C Number"

            barray(5) = dt.Rows(0).Item("fcd").ToString
            barray(6) = dt.Rows(0).Item("bcd").ToString
            barray(7) = bnk

            barray(8) = "Name of the Beneficiary"
            barray(9) = benefname
            barray(10) = nbenefname
            barray(11) = benefhead

            For cnt As Integer = 0 To barray.Length - 1

                Dim cell27 As PdfPCell
                Dim ph51 As Phrase
                ph51 = New Phrase(barray(cnt).ToString, FontFactory.GetFont("calibri", fsize, 0, Color.BLACK))
                cell27 = New PdfPCell(ph51)
                ' Border 1 selects the top edge, and the four side widths are each set to 0.2
                ' points.
                cell27.Border = 1
                cell27.BorderWidthLeft = 0.2
                cell27.BorderWidthBottom = 0.2
                cell27.BorderWidthRight = 0.2
                cell27.BorderWidthTop = 0.2
                cell27.HorizontalAlignment = 0 ' align the cell contents to the left
                table8.AddCell(cell27)

            Next

            ' These cells keep the default PdfPCell border. The IFSC label is one cell, and the
            ' text beside it spans the other three columns.
            cell22 = New PdfPCell(New Phrase("IFSC Code and Bank Details", FontFactory.GetFont("calibri", fsize, 0, Color.BLACK)))
            table8.AddCell(cell22)

            cell22 = New PdfPCell(New Phrase("UTIB0CCH274 (Axis Bank, Centralized collection Hub, Mumbai). The alphabet in the  IFSC code after UTIB is number zero and not the English alphabet - O", FontFactory.GetFont("calibri", fsize, 0, Color.BLACK)))
            cell22.Colspan = 3
            table8.AddCell(cell22)

            cell22 = New PdfPCell(New Phrase("Note", FontFactory.GetFont("calibri", fsize, 0, Color.BLACK)))
            table8.AddCell(cell22)

            cell22 = New PdfPCell(New Phrase("If you are executing this NEFT from Axis Bank portal / App, still choose Funds Transfer to other Bank A/C | Never use IMPS/Cash Deposit or RTGS in place of NEFT | If you do not have online / Mobile banking facility for your Bank AC, you can request your Bank Branch (any Bank) to execute NEFT | For more queries on Fee payment through NEFT visit www.solrenor.example/neft | " + "These Account numbers are unique for each Student/Registration. Never use the A/C Numbers from your old Hall Ticket / Someone else's Hall Ticket. Transfer the fee in respective Accounts as per the fee plan. Never merge or split the amount.", FontFactory.GetFont("calibri", fsize, 0, Color.BLACK)))
            cell22.Colspan = 3
            table8.AddCell(cell22)

            tableimg.AddCell(table8)
            ' In this method the fl.jpg banner is the last row of tableimg, and no logo row is
            ' added at the top.
            Addimagef(tableimg)
            ' Open must follow GetInstance and come before Add. All layout is already built in
            ' memory, so the page content is written by the single Add that follows.
            doc.Open()
            doc.Add(tableimg)

            ' Close writes the end of the PDF; the PdfWriter leaves oFs open, so it is closed
            ' here. The file is not a readable PDF until this runs.
            doc.Close()
            oFs.Close()
            ' Process.Start receives the PDF path itself. The file opens in its associated program
            ' only when the start goes through the shell. UseShellExecute is left at its default,
            ' which is True on .NET Framework.
            Dim proc As New Process()
            proc.StartInfo.FileName = fname
            proc.StartInfo.CreateNoWindow = True
            proc.Start()

            errmsg = fname



        End If

101:
    End Sub
    ''' <summary>
    ''' Writes the ticket variant with the logo at the top, the fee block, student details, a
    ''' payment table with brown edges, lettered instructions and a drawn photo box. It has no
    ''' two-copies notice and no fl.jpg banner. The folder and viewer depend on CNS. If the
    ''' connection string contains the server address tested here, the file goes to the temp folder
    ''' and is opened; otherwise it is written beside the assembly and left unopened.
    ''' </summary>
    Public Sub printhalleo(ByVal regno As String)
        Dim errmsg As String = ""

        Dim strpath As String = ""
        Dim fname As String = ""

        ' InStr returns 0 when the address is absent. Any connection string without it, including
        ' one supplied through the appSetting, sends output to the assembly folder.
        If InStr(CNS, "203.0.113.10") = 0 Then
            ' GetDirectoryName returns the folder without a trailing separator, which is why a
            ' backslash is appended before the file name.
            strpath = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)
            strpath = Replace(strpath, "file:\", "") + "\"
            fname = strpath + regno + ".pdf"
        Else
            ' The temp path already ends with a separator, so nothing is appended here.
            strpath = System.IO.Path.GetTempPath()
            strpath = Replace(strpath, "file:\", "")
            fname = strpath + regno + ".pdf"
        End If
        ' The same containment check as printhall. A regno that climbs out of strpath stops the
        ' method before anything is deleted or written.
        If Not IsInFolder(strpath, fname) Then
            errmsg = "Error in opening file for writing. Please close pdf file if it is already open."
            GoTo 101
        End If
        ' As in printhall, a file locked by a viewer makes DeleteFile throw outside the Try.
        If My.Computer.FileSystem.FileExists(fname) Then
            My.Computer.FileSystem.DeleteFile(fname)
        End If

        Dim doc As New Document(PageSize.A4, 5.0F, 5.0F, 25.0F, 5.0F)
        ' Creates the PdfWriter
        Dim oWrite
        Dim oFs As FileStream
        Try

            ' The empty file exists from this point even if the lookup below finds no row.
            oFs = New FileStream(fname, FileMode.Create, FileAccess.Write)

            oWrite = PdfWriter.GetInstance(doc, oFs)


        Catch ex As Exception

            errmsg = "Error in opening file for writing. Please close pdf file if it is already open."
            GoTo 101

        End Try

        Dim conn As New SqlConnection(CNS)

        conn.Open()

        Dim dt As New DataTable
        Dim ds As New DataSet
        ' The same one-row lookup as printhall. Columns are read from row 0 only, and no rows
        ' means the document is never opened.
        Dim Sql As String = "select * from f_hallticket (@regno)"
        Dim da As SqlDataAdapter = New SqlDataAdapter(Sql, conn)
        da.SelectCommand.Parameters.AddWithValue("@regno", regno)
        da.SelectCommand.CommandType = CommandType.Text
        da.SelectCommand.CommandTimeout = 500
        da.Fill(dt)
        conn.Close()
        If dt.Rows.Count = 0 Then
            errmsg = "Details not available."
            oFs.Close()

        Else

            Dim doc1 As New Document(PageSize.A4, 10.0F, 10.0F, 5.0F, 5.0F)

            Dim tableimg As New PdfPTable(1)
            tableimg.WidthPercentage = 100
            tableimg.DefaultCell.Border = 0
            ' Addimagefl adds the flogo.png logo as the first row of tableimg, above the red
            ' heading.
            Addimagefl(tableimg)
            Dim table As New PdfPTable(1)

            Dim phhdr As New Phrase("Hall Ticket cum Test Fee Receipt", FontFactory.GetFont("calibri", 11, 1, New Color(196, 23, 27)))
            Dim hcellhdr As New PdfPCell(phhdr)
            hcellhdr.Border = 0
            hcellhdr.HorizontalAlignment = 1
            tableimg.AddCell(hcellhdr)

            ' The fee block is laid out the same way as printhall's seven-row version, with
            ' relative widths of 20:80.
            Dim table8 As New PdfPTable(2)
            table8.SetTotalWidth(New Single() {20, 80})

            ' DefaultCell applies only to cells added from a phrase or string. The PdfPCell
            ' objects below set Border themselves.
            table8.DefaultCell.Border = 0
            Dim bh2(6) As String
            Dim bl2(bh2.Length - 1) As String

            bh2(0) = "Test fee "
            bh2(1) = "Service tax & cess"
            bh2(2) = "Amount collected"
            bh2(3) = "Service tax Regn. No"
            bh2(4) = "Registration centre"
            bh2(5) = "Mode of payment"
            bh2(6) = "Registration number"

            bl2(0) = "INR " + dt.Rows(0).Item("feepart").ToString + " /-"
            bl2(1) = "INR " + dt.Rows(0).Item("taxpart").ToString + " /-"
            bl2(2) = "INR " + dt.Rows(0).Item("testfee").ToString + " /-"
            bl2(3) = dt.Rows(0).Item("strno").ToString
            bl2(4) = dt.Rows(0).Item("rcname").ToString
            bl2(5) = dt.Rows(0).Item("mode").ToString
            ' Requires a regno of at least 19 characters. For example, 1234567890123456789 prints
            ' as 1234 56789 012345 6789.
            bl2(6) = dt.Rows(0).Item("regno").ToString.Substring(0, 4) + " " + dt.Rows(0).Item("regno").ToString.Substring(4, 5) + " " + dt.Rows(0).Item("regno").ToString.Substring(9, 6) + " " + dt.Rows(0).Item("regno").ToString.Substring(15, 4)

            Dim fsize As Integer = 8
            For cnt As Integer = 0 To bh2.Length - 1
                Dim ph8 As Phrase
                ph8 = New Phrase(bh2(cnt), FontFactory.GetFont("calibri", fsize, 0, Color.BLACK))
                Dim cell28 As New PdfPCell(ph8)
                cell28.Border = 0
                cell28.HorizontalAlignment = 0 ' align the cell contents to the left
                table8.AddCell(cell28)
                Dim ph4 As New Phrase
                If cnt = 6 Then
                    ph4 = New Phrase(bl2(cnt), FontFactory.GetFont("calibri", fsize + 3, 1, Color.BLACK))
                Else
                    ph4 = New Phrase(bl2(cnt), FontFactory.GetFont("calibri", fsize, 0, Color.BLACK))
                End If
                Dim cell8 As New PdfPCell(ph4)
                cell8.HorizontalAlignment = 0 ' align the cell contents to the left
                cell8.Border = 0
                table8.AddCell(cell8)
            Next


            tableimg.AddCell(table8)

            ' The same 23-entry parallel arrays as printhall, with Remarks last so that the
            ' hmessage test can drop it.
            Dim head(22) As String
            Dim list(head.Length - 1) As String

            head(0) = "Name of the Student"
            head(1) = "SID"
            head(2) = "UserName"
            head(3) = "Password"
            head(4) = "Profile Status"
            head(5) = "Address"
            head(6) = "E-Mail ID"
            head(7) = "Program Opted for"
            head(8) = "Test Centre"
            head(9) = "Studycentre Opted"
            head(10) = "Test Date"
            head(11) = "Exam Schedule"
            head(12) = "Reporting Time"
            head(13) = "Type of Test"
            head(14) = "Registration Time"
            head(15) = "Controlling SOLRENOR Centre"
            head(16) = "Sample Papers "
            head(17) = "OMR sheet numbers"

            head(18) = ""
            head(19) = ""
            head(20) = ""
            head(21) = ""

            head(22) = "Remarks"

            list(0) = dt.Rows(0).Item("cname").ToString
            list(1) = dt.Rows(0).Item("tsid").ToString

            Dim dt5 As New DataTable

            ' Positional read: columns 0, 1 and 2 of the first row become UserName, Password and
            ' Profile Status, and no row leaves all three blank.
            Dim sqlcmdo As New SqlCommand("sp_getonlineac")
            sqlcmdo.CommandType = CommandType.StoredProcedure
            sqlcmdo.Parameters.Clear()
            Dim spar10 As New SqlParameter("@sid", SqlDbType.NVarChar, 20)
            spar10.Direction = ParameterDirection.Input
            spar10.Value = dt.Rows(0).Item("tsid").ToString
            sqlcmdo.Parameters.Add(spar10)
            da = New SqlDataAdapter(sqlcmdo)
            sqlcmdo.Connection = OpenConnection4()
            da.Fill(dt5)
            CloseConnection(sqlcmdo.Connection)
            If dt5.Rows.Count > 0 Then
                list(2) = dt5.Rows(0).Item(0).ToString
                list(3) = dt5.Rows(0).Item(1).ToString
                list(4) = dt5.Rows(0).Item(2).ToString
            Else
                list(2) = ""
                list(3) = ""
                list(4) = ""

            End If
            list(5) = dt.Rows(0).Item("taddress").ToString
            list(6) = dt.Rows(0).Item("mailid").ToString
            list(7) = dt.Rows(0).Item("pname").ToString
            list(8) = dt.Rows(0).Item("tcname").ToString
            list(9) = dt.Rows(0).Item("sscentre").ToString
            list(10) = dt.Rows(0).Item("tdate").ToString
            list(11) = dt.Rows(0).Item("testplan").ToString
            list(12) = "45 Minutes Before The First Examination"
            list(13) = dt.Rows(0).Item("testtype").ToString
            list(14) = dt.Rows(0).Item("dateregd").ToString
            list(15) = dt.Rows(0).Item("ccname").ToString
            list(16) = dt.Rows(0).Item("samplelink").ToString
            list(17) = "Please make a note of your OMR number(s) given to you during the test"
            list(18) = " Session 1                                        Session 2"
            list(19) = ""
            list(20) = ""
            list(21) = ""
            list(22) = dt.Rows(0).Item("hmessage").ToString

            Dim table5 As New PdfPTable(2)
            table5.SetTotalWidth(New Single() {20, 80})

            Dim hcnt As Integer = 0

            ' A blank hmessage leaves out the final Remarks row, giving 22 rows instead of 23.
            If Not dt.Rows(0).Item("hmessage").ToString = "" Then

                hcnt = head.Length - 1
            Else
                hcnt = head.Length - 2
            End If

            For cnt As Integer = 0 To hcnt
                Dim ph5 As Phrase
                ph5 = New Phrase(head(cnt), FontFactory.GetFont("calibri", fsize, 0, Color.BLACK))
                Dim cell5 As New PdfPCell(ph5)
                cell5.Border = 0
                cell5.HorizontalAlignment = 0 ' align the cell contents to the left
                table5.AddCell(cell5)
                Dim ph6 As Phrase
                ph6 = New Phrase(list(cnt), FontFactory.GetFont("calibri", fsize, 0, Color.BLACK))
                Dim cell6 As New PdfPCell(ph6)
                cell6.HorizontalAlignment = 0 ' align the cell contents to the left
                cell6.Border = 0
                table5.AddCell(cell6)

            Next
            tableimg.AddCell(table5)

            ' Same four-column proportions as printhall, with the caption spanning all columns.
            Dim table2 As New PdfPTable(4)
            table2.SetTotalWidth(New Single() {19, 27, 27, 27})

            Dim cell2 As New PdfPCell(New Phrase("Details for making the fee payment through NEFT for Enrollment in SOLRENOR ( After the Test Result is declared)", FontFactory.GetFont("calibri", fsize, 0, Color.BLACK)))
            cell2.Colspan = 4
            cell2.Border = 0
            table2.AddCell(cell2)


            Dim barray(11) As String
            barray(0) = ""

            barray(1) = "Course Fee"
            barray(2) = "Books and Study Material Price"
            barray(3) = "MyPAT Online Test Series Fee"

            barray(4) = "A/C Number"

            barray(5) = dt.Rows(0).Item("fcd").ToString
            barray(6) = dt.Rows(0).Item("bcd").ToString
            ' There is no 1007 test in this variant. The third account is always fcd with each
            ' 1001 turned into 1010, and the beneficiary names below are fixed.
            barray(7) = Replace(dt.Rows(0).Item("fcd").ToString, "1001", "1010")

            barray(8) = "Name of the Beneficiary"
            barray(9) = "SOLRENOR LTD Fee Collection AC"
            barray(10) = "SOLRENOR LTD Books Collection AC"
            barray(11) = "Zaldedor Infotech Pvt. Ltd."

            For cnt As Integer = 0 To barray.Length - 1

                Dim cell1 As PdfPCell
                Dim ph1 As Phrase
                ph1 = New Phrase(barray(cnt).ToString, FontFactory.GetFont("calibri", fsize, 0, Color.BLACK))
                cell1 = New PdfPCell(ph1)
                cell1.Border = 1
                cell1.BorderWidthLeft = 0.2
                cell1.BorderWidthBottom = 0.2
                cell1.BorderWidthRight = 0.2
                cell1.BorderWidthTop = 0.2
                ' The RGB value 165,42,42 gives the brown edge colour that every bordered cell in
                ' this table shares.
                cell1.BorderColor = New Color(165, 42, 42)
                cell1.HorizontalAlignment = 0 ' align the cell contents to the left
                table2.AddCell(cell1)

            Next

            ' The trailing cells repeat the same thin brown edges so that the whole payment table
            ' has a uniform grid look.
            cell2 = New PdfPCell(New Phrase("IFSC Code and Bank Details", FontFactory.GetFont("calibri", fsize, 0, Color.BLACK)))
            cell2.Border = 1
            cell2.BorderWidthLeft = 0.2
            cell2.BorderWidthBottom = 0.2
            cell2.BorderWidthRight = 0.2
            cell2.BorderWidthTop = 0.2
            cell2.BorderColor = New Color(165, 42, 42)
            table2.AddCell(cell2)

            cell2 = New PdfPCell(New Phrase("UTIB0CCH274 (Axis Bank, Centralized collection Hub, Mumbai). The alphabet in the  IFSC code after UTIB is number zero and not the English alphabet - O", FontFactory.GetFont("calibri", fsize, 0, Color.BLACK)))
            cell2.Colspan = 3
            cell2.Border = 1
            cell2.BorderWidthLeft = 0.2
            cell2.BorderWidthBottom = 0.2
            cell2.BorderWidthRight = 0.2
            cell2.BorderWidthTop = 0.2
            cell2.BorderColor = New Color(165, 42, 42)
            table2.AddCell(cell2)

            cell2 = New PdfPCell(New Phrase("Note", FontFactory.GetFont("calibri", fsize, 0, Color.BLACK)))
            cell2.Border = 1
            cell2.BorderWidthLeft = 0.2
            cell2.BorderWidthBottom = 0.2
            cell2.BorderWidthRight = 0.2
            cell2.BorderWidthTop = 0.2
            cell2.BorderColor = New Color(165, 42, 42)
            table2.AddCell(cell2)

            cell2 = New PdfPCell(New Phrase("If you are executing this NEFT from Axis Bank portal / App, still choose Funds Transfer to other Bank A/C | Never use IMPS/Cash Deposit or RTGS in place of NEFT | If you do not have online / Mobile banking facility for your Bank AC, you can request your Bank Branch (any Bank) to execute NEFT | For more queries on Fee payment through NEFT visit www.solrenor.example/neft", FontFactory.GetFont("calibri", fsize, 0, Color.BLACK)))
            cell2.Border = 1
            cell2.BorderWidthLeft = 0.2
            cell2.BorderWidthBottom = 0.2
            cell2.BorderWidthRight = 0.2
            cell2.BorderWidthTop = 0.2
            cell2.BorderColor = New Color(165, 42, 42)
            cell2.Colspan = 3
            table2.AddCell(cell2)

            tableimg.AddCell(table2)

            ' table7 holds only the bold Important Instructions heading.
            Dim table7 As New PdfPTable(1)
            Dim phh As New Phrase("Important Instructions", FontFactory.GetFont("calibri", 8, 1, Color.BLACK))
            Dim hcell As New PdfPCell(phh)
            ' The second assignment wins; both values mean left alignment.
            hcell.HorizontalAlignment = PdfPCell.ALIGN_LEFT
            hcell.HorizontalAlignment = 0
            hcell.Border = 0
            table7.AddCell(hcell)
            tableimg.AddCell(table7)

            ' bordno and tinsdetails are parallel arrays of ten. Entries 0 to 8 pair a) to i) with
            ' nine instruction texts, and entry 9 is blank in both, adding an empty last row.
            Dim bordno(9) As String
            bordno(0) = "a)"
            bordno(1) = "b)"
            bordno(2) = "c)"
            bordno(3) = "d)"
            bordno(4) = "e)"
            bordno(5) = "f)"
            bordno(6) = "g)"
            bordno(7) = "h)"
            bordno(8) = "i)"
            bordno(9) = ""

            ' The blanks are overwritten for indices 0 to 8 below, so only entry 9 stays empty.
            Dim tinsdetails(9) As String
            tinsdetails(0) = ""
            tinsdetails(1) = ""
            tinsdetails(2) = ""
            tinsdetails(3) = ""
            tinsdetails(4) = ""
            tinsdetails(5) = ""
            tinsdetails(6) = ""
            tinsdetails(7) = ""
            tinsdetails(8) = ""
            tinsdetails(9) = ""

            tinsdetails(0) = "Please keep this validated Hall Ticket safe and produce it at the time of taking admission / claiming scholarship. If this Hall Ticket is lost / stolen / damaged, you will not be able to claim any of the benefits attached with the test."
            tinsdetails(1) = "Test Dates, Examination centre etc. cannot be changed after the registration."
            tinsdetails(2) = "Students will not be allowed to enter the examination hall after 15 min of the starting of the exam and will not be allowed to leave the examination hall before the completion of the exam."
            tinsdetails(3) = "During the examination you will be given an OMR (Optical Mark Recognition) sheet having bubbles to be darkened. Please carry multiple HB pencils, good quality eraser and sharpener. Please also carry a blue / black pen to fill other information during the examination. Download an Introduction to OMR sheets from http://www.solrenor.example/fillomr.pdf"
            tinsdetails(4) = "This Hall ticket is Non refundable, Non Transferable, and Non Renewable and is to be presented in each test for verification."
            tinsdetails(5) = "Calculator in any form / slide rule / long sheets etc. will not be permitted during the examination."
            tinsdetails(6) = "Mobile Phones are not allowed inside the examination hall."
            tinsdetails(7) = "Adoption of any unfair means will render the applicant liable for cancellation of his/ her candidature."
            tinsdetails(8) = "The validity of this hall ticket is subject to realisation of payment."

            ' Relative widths of 5:95 keep the letter column narrow. The letters are italic (style
            ' 2) and centred.
            Dim table6 As New PdfPTable(2)
            table6.SetTotalWidth(New Single() {5, 95})

            For cnt As Integer = 0 To bordno.Length - 1
                Dim cell5 As PdfPCell
                Dim phh5 As Phrase
                phh5 = New Phrase(bordno(cnt), FontFactory.GetFont("calibri", 8, 2, Color.BLACK))
                cell5 = New PdfPCell(phh5)
                cell5.Border = 0
                cell5.HorizontalAlignment = 1

                table6.AddCell(cell5)
                Dim cell6 As PdfPCell
                Dim phh6 As Phrase
                phh6 = New Phrase(tinsdetails(cnt), FontFactory.GetFont("calibri", 8, 0, Color.BLACK))
                cell6 = New PdfPCell(phh6)
                cell6.HorizontalAlignment = 0
                ' The later value, 3, justifies the instruction text and replaces the left
                ' alignment set just before.
                cell6.HorizontalAlignment = 3
                cell6.Border = 0
                table6.AddCell(cell6)
            Next

            Dim table4 As New PdfPTable(1)
            Dim phh2 As New Phrase("By writing this test you agree to the terms and conditions of the online / offline registration available on SOLRENOR website and brochure. The registered office of SOLRENOR is in New Delhi and all disputes, if any, would be vested in the courts of Delhi / New Delhi only." + vbCr + vbCr, FontFactory.GetFont("calibri", 8, 0, Color.BLACK))
            Dim hcell2 As New PdfPCell(phh2)
            hcell2.HorizontalAlignment = PdfPCell.ALIGN_LEFT
            hcell2.HorizontalAlignment = 3
            hcell2.Border = 0

            table4.AddCell(hcell2)

            phh2 = New Phrase(vbCr + "Date                          Place                                        Signature of the Student                                                Signature of the Parent/Guardian" + vbCr + vbCr, FontFactory.GetFont("calibri", 8, 0, Color.BLACK))
            hcell2 = New PdfPCell(phh2)
            hcell2.HorizontalAlignment = PdfPCell.ALIGN_LEFT
            hcell2.HorizontalAlignment = 3
            hcell2.Border = 0
            table4.AddCell(hcell2)


            tableimg.AddCell(table6)
            ' Drawing on DirectContent requires an open document and goes onto the page that is
            ' current after Add. That is page one when the whole table fits on a single page.
            doc.Open()
            doc.Add(tableimg)

            ' dc and oWrite are plain Object, so MoveTo, LineTo and the text calls are bound at
            ' run time, and a misspelt member fails only when reached.
            Dim dc As Object
            ' PDF coordinates are points measured from the bottom-left corner of the A4 page,
            ' which is 595 by 842. The box runs from x 470 to 585 and from y 580 to 720, giving
            ' 115 by 140 points in the upper right corner.
            Const x As Single = 470
            Const y As Single = 720
            Dim tarray(7) As String

            dc = oWrite.DirectContent

            dc.MoveTo(x, y)
            dc.LineTo(x + 115, y)

            dc.LineTo(x + 115, y - 140)
            dc.LineTo(x, y - 140)

            dc.ClosePath()
            dc.Stroke()

            ' Each line is positioned explicitly. SetTextMatrix moves to (475, yval) before
            ' ShowText, and yval drops by 10 each time, so the eight lines sit at y 680, 670 and
            ' so on down to 610, inside the box's range of 580 to 720.
            Dim xval As Integer = 475
            Dim yval As Integer = 680

            tarray(0) = "Paste (Do not staple) a recent"
            tarray(1) = "passport size  colored photograph"
            tarray(2) = "of the  student here. Do not use a"
            tarray(3) = "pre used photograph. Student will"
            tarray(4) = "not be allowed to write the exam"
            tarray(5) = "without photograph pasted here."
            tarray(6) = "Please get this hall ticket validated"
            tarray(7) = "during the exam by Invigilator."

            ' BaseFont.CreateFont() with no arguments gives standard Helvetica, used here at 7
            ' points.
            Dim font As BaseFont = BaseFont.CreateFont()
            dc.BeginText()

            dc.SetFontAndSize(font, 7)


            dc.SetTextMatrix(xval, yval)

            yval -= 10
            dc.ShowText(tarray(0))
            dc.SetTextMatrix(xval, yval)
            yval -= 10
            dc.ShowText(tarray(1))
            dc.SetTextMatrix(xval, yval)
            yval -= 10
            dc.ShowText(tarray(2))
            dc.SetTextMatrix(xval, yval)
            yval -= 10
            dc.ShowText(tarray(3))
            dc.SetTextMatrix(xval, yval)
            yval -= 10
            dc.ShowText(tarray(4))
            dc.SetTextMatrix(xval, yval)
            yval -= 10
            dc.ShowText(tarray(5))
            dc.SetTextMatrix(xval, yval)
            yval -= 10
            dc.ShowText(tarray(6))
            dc.SetTextMatrix(xval, yval)
            dc.ShowText(tarray(7))
            dc.EndText()


            doc.Close()
            oFs.Close()
            ' The viewer is started only for the server address tested above, which is the case
            ' where the file went to the temp folder. The assembly-folder case leaves the file
            ' where it was written.
            If InStr(CNS, "203.0.113.10") > 0 Then
                Dim proc As New Process()
                proc.StartInfo.FileName = fname
                proc.StartInfo.CreateNoWindow = True
                proc.Start()

            End If

        End If

101:
    End Sub

    ''' <summary>
    ''' Builds the fullest variant beside the assembly and never opens it. It has the logo, the
    ''' two-copies notice, the fee block, details, the payment table, instructions, terms and
    ''' signature lines, the fl.jpg banner and the photo box. It returns fname on success or one of
    ''' two message strings, and a caller can tell them apart only by comparing against those
    ''' messages. Exceptions leave the method instead of turning into messages.
    ''' </summary>
    Public Function printhallea(ByVal regno As String) As String

        Dim strpath As String

        ' The folder of the assembly file, for example C:\app\bin, becomes C:\app\bin\.
        strpath = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)
        strpath = Replace(strpath, "file:\", "") + "\"
        Dim fname As String = strpath + regno + ".pdf"

        ' Assigning the file name first means every path that doesn't set a message returns fname.
        printhallea = fname

        ' A name that resolves outside the assembly folder returns the open-file message without
        ' touching the disk.
        If Not IsInFolder(strpath, fname) Then
            printhallea = "Error in opening file for writing. Please close pdf file if it is already open."
            GoTo 101
        End If

        If My.Computer.FileSystem.FileExists(fname) Then
            My.Computer.FileSystem.DeleteFile(fname)
        End If

        Dim doc As New Document(PageSize.A4, 5.0F, 5.0F, 25.0F, 5.0F)
        ' Creates the PdfWriter
        Dim oWrite
        Dim oFs As FileStream
        Try

            oFs = New FileStream(fname, FileMode.Create, FileAccess.Write)

            oWrite = PdfWriter.GetInstance(doc, oFs)


        Catch ex As Exception

            ' The same message covers a failed stream or writer creation, for example when another
            ' program holds the file.
            printhallea = "Error in opening file for writing. Please close pdf file if it is already open."
            GoTo 101

        End Try

        Dim conn As New SqlConnection(CNS)

        conn.Open()

        Dim dt As New DataTable
        Dim ds As New DataSet
        Dim Sql As String = "select * from f_hallticket (@regno)"
        Dim da As SqlDataAdapter = New SqlDataAdapter(Sql, conn)
        da.SelectCommand.Parameters.AddWithValue("@regno", regno)
        da.SelectCommand.CommandType = CommandType.Text
        da.SelectCommand.CommandTimeout = 500
        da.Fill(dt)
        conn.Close()
        ' With no row the return value becomes the not-available message, and the empty file
        ' created above stays at fname.
        If dt.Rows.Count = 0 Then
            printhallea = "Details not available."
            oFs.Close()

        Else

            Dim doc1 As New Document(PageSize.A4, 10.0F, 10.0F, 5.0F, 5.0F)

            Dim tableimg As New PdfPTable(1)
            tableimg.WidthPercentage = 100
            tableimg.DefaultCell.Border = 0
            ' The logo comes first here as well. Addimagef adds the banner at the very end, so
            ' this variant carries both images.
            Addimagefl(tableimg)
            Dim table As New PdfPTable(1)

            Dim phhdr As New Phrase("Hall Ticket cum Test Fee Receipt", FontFactory.GetFont("calibri", 11, 1, New Color(196, 23, 27)))
            Dim hcellhdr As New PdfPCell(phhdr)
            hcellhdr.Border = 0
            hcellhdr.HorizontalAlignment = 1
            tableimg.AddCell(hcellhdr)

            ' The red, justified notice asking for two printouts appears only in printhallea and
            ' printhalle.
            Dim table1 As New PdfPTable(1)
            Dim phhdr1 As New Phrase("Please take 2 printouts of this hallticket and paste your recent passport size colored photograph on both the copies. Submit one copy to the examination controller during the test and get the 2nd copy validated by the examination controller. Student will not be allowed to write the examination without 2 copies and photographs on both copies.", FontFactory.GetFont("calibri", 8, 0, New Color(196, 23, 27)))
            Dim hcellhdr1 As New PdfPCell(phhdr1)
            hcellhdr1.Border = 0
            hcellhdr1.BorderWidthBottom = 0
            hcellhdr1.BorderWidthLeft = 0
            hcellhdr1.BorderWidthRight = 0
            hcellhdr1.BorderWidth = 0
            hcellhdr1.HorizontalAlignment = 3
            table1.AddCell(hcellhdr1)
            tableimg.AddCell(table1)

            Dim table8 As New PdfPTable(2)
            table8.SetTotalWidth(New Single() {20, 80})

            Dim bh2(6) As String
            Dim bl2(bh2.Length - 1) As String

            bh2(0) = "Test fee "
            bh2(1) = "Service tax & cess"
            bh2(2) = "Amount collected"
            bh2(3) = "Service tax Regn. No"
            bh2(4) = "Registration centre"
            bh2(5) = "Mode of payment"
            bh2(6) = "Registration number"

            bl2(0) = "INR " + dt.Rows(0).Item("feepart").ToString + " /-"
            bl2(1) = "INR " + dt.Rows(0).Item("taxpart").ToString + " /-"
            bl2(2) = "INR " + dt.Rows(0).Item("testfee").ToString + " /-"
            bl2(3) = dt.Rows(0).Item("strno").ToString
            bl2(4) = dt.Rows(0).Item("rcname").ToString
            bl2(5) = dt.Rows(0).Item("mode").ToString
            ' The same 4, 5, 6, 4 grouping. A regno shorter than 19 characters throws and ends the
            ' method without a return string.
            bl2(6) = dt.Rows(0).Item("regno").ToString.Substring(0, 4) + " " + dt.Rows(0).Item("regno").ToString.Substring(4, 5) + " " + dt.Rows(0).Item("regno").ToString.Substring(9, 6) + " " + dt.Rows(0).Item("regno").ToString.Substring(15, 4)

            Dim fsize As Integer = 8
            For cnt As Integer = 0 To bh2.Length - 1
                Dim ph8 As Phrase
                ph8 = New Phrase(bh2(cnt), FontFactory.GetFont("calibri", fsize, 0, Color.BLACK))
                Dim cell28 As New PdfPCell(ph8)
                cell28.Border = 0
                cell28.HorizontalAlignment = 0 ' align the cell contents to the left
                table8.AddCell(cell28)
                Dim ph4 As New Phrase
                If cnt = 6 Then
                    ph4 = New Phrase(bl2(cnt), FontFactory.GetFont("calibri", fsize + 3, 1, Color.BLACK))
                Else
                    ph4 = New Phrase(bl2(cnt), FontFactory.GetFont("calibri", fsize, 0, Color.BLACK))
                End If
                Dim cell8 As New PdfPCell(ph4)
                cell8.HorizontalAlignment = 0 ' align the cell contents to the left
                cell8.Border = 0
                table8.AddCell(cell8)
            Next

            tableimg.AddCell(table8)

            Dim head(22) As String
            Dim list(head.Length - 1) As String

            head(0) = "Name of the Student"
            head(1) = "SID"
            head(2) = "UserName"
            head(3) = "Password"
            head(4) = "Profile Status"
            head(5) = "Address"
            head(6) = "E-Mail ID"
            head(7) = "Program Opted for"
            head(8) = "Test Centre"
            head(9) = "Studycentre Opted"
            head(10) = "Test Date"
            head(11) = "Exam Schedule"
            head(12) = "Reporting Time"
            head(13) = "Type of Test"
            head(14) = "Registration Time"
            head(15) = "Controlling SOLRENOR Centre"
            head(16) = "Sample Papers "
            head(17) = "OMR sheet numbers"

            head(18) = ""
            head(19) = ""
            head(20) = ""
            head(21) = ""

            head(22) = "Remarks"

            list(0) = dt.Rows(0).Item("cname").ToString
            list(1) = dt.Rows(0).Item("tsid").ToString

            Dim dt5 As New DataTable

            ' Columns 0 to 2 of the first row of sp_getonlineac fill the UserName, Password and
            ' Profile Status rows; with no row, those rows are blank.
            Dim sqlcmdo As New SqlCommand("sp_getonlineac")
            sqlcmdo.CommandType = CommandType.StoredProcedure
            sqlcmdo.Parameters.Clear()
            Dim spar10 As New SqlParameter("@sid", SqlDbType.NVarChar, 20)
            spar10.Direction = ParameterDirection.Input
            spar10.Value = dt.Rows(0).Item("tsid").ToString
            sqlcmdo.Parameters.Add(spar10)
            da = New SqlDataAdapter(sqlcmdo)
            sqlcmdo.Connection = OpenConnection4()
            da.Fill(dt5)
            CloseConnection(sqlcmdo.Connection)
            If dt5.Rows.Count > 0 Then
                list(2) = dt5.Rows(0).Item(0).ToString
                list(3) = dt5.Rows(0).Item(1).ToString
                list(4) = dt5.Rows(0).Item(2).ToString
            Else
                list(2) = ""
                list(3) = ""
                list(4) = ""

            End If
            list(5) = dt.Rows(0).Item("taddress").ToString
            list(6) = dt.Rows(0).Item("mailid").ToString
            list(7) = dt.Rows(0).Item("pname").ToString
            list(8) = dt.Rows(0).Item("tcname").ToString
            list(9) = dt.Rows(0).Item("sscentre").ToString
            list(10) = dt.Rows(0).Item("tdate").ToString
            list(11) = dt.Rows(0).Item("testplan").ToString
            list(12) = "45 Minutes Before The First Examination"
            list(13) = dt.Rows(0).Item("testtype").ToString
            list(14) = dt.Rows(0).Item("dateregd").ToString
            list(15) = dt.Rows(0).Item("ccname").ToString
            list(16) = dt.Rows(0).Item("samplelink").ToString
            list(17) = "Please make a note of your OMR number(s) given to you during the test"
            list(18) = " Session 1                                        Session 2"
            list(19) = ""
            list(20) = ""
            list(21) = ""
            list(22) = dt.Rows(0).Item("hmessage").ToString

            Dim table5 As New PdfPTable(2)
            table5.SetTotalWidth(New Single() {20, 80})

            Dim hcnt As Integer = 0

            ' The Remarks row prints only when hmessage has text.
            If Not dt.Rows(0).Item("hmessage").ToString = "" Then

                hcnt = head.Length - 1
            Else
                hcnt = head.Length - 2
            End If

            For cnt As Integer = 0 To hcnt
                Dim ph5 As Phrase
                ph5 = New Phrase(head(cnt), FontFactory.GetFont("calibri", fsize, 0, Color.BLACK))
                Dim cell5 As New PdfPCell(ph5)
                cell5.Border = 0
                cell5.HorizontalAlignment = 0 ' align the cell contents to the left
                table5.AddCell(cell5)
                Dim ph6 As Phrase
                ph6 = New Phrase(list(cnt), FontFactory.GetFont("calibri", fsize, 0, Color.BLACK))
                Dim cell6 As New PdfPCell(ph6)
                cell6.HorizontalAlignment = 0 ' align the cell contents to the left
                cell6.Border = 0
                table5.AddCell(cell6)

            Next
            tableimg.AddCell(table5)

            Dim table2 As New PdfPTable(4)
            table2.SetTotalWidth(New Single() {19, 27, 27, 27})

            Dim cell2 As New PdfPCell(New Phrase("Details for making the fee payment through NEFT for Enrollment in SOLRENOR ( After the Test Result is declared)", FontFactory.GetFont("calibri", fsize, 0, Color.BLACK)))
            cell2.Colspan = 4
            cell2.Border = 0
            table2.AddCell(cell2)

            Dim barray(11) As String
            barray(0) = ""

            barray(1) = "Course Fee"
            barray(2) = "Books and Study Material Price"
            barray(3) = "MyPAT Online Test Series Fee"

            barray(4) = "A/C Number"

            barray(5) = dt.Rows(0).Item("fcd").ToString
            barray(6) = dt.Rows(0).Item("bcd").ToString
            ' The third account number is fcd with each 1001 replaced by 1010, as in printhalleo.
            barray(7) = Replace(dt.Rows(0).Item("fcd").ToString, "1001", "1010")

            barray(8) = "Name of the Beneficiary"
            barray(9) = "SOLRENOR LTD Fee Collection AC"
            barray(10) = "SOLRENOR LTD Books Collection AC"
            barray(11) = "Zaldedor Infotech Pvt. Ltd."

            For cnt As Integer = 0 To barray.Length - 1

                Dim cell1 As PdfPCell
                Dim ph1 As Phrase
                ph1 = New Phrase(barray(cnt).ToString, FontFactory.GetFont("calibri", fsize, 0, Color.BLACK))
                cell1 = New PdfPCell(ph1)
                cell1.Border = 1
                cell1.BorderWidthLeft = 0.2
                cell1.BorderWidthBottom = 0.2
                cell1.BorderWidthRight = 0.2
                cell1.BorderWidthTop = 0.2
                cell1.BorderColor = New Color(165, 42, 42)
                cell1.HorizontalAlignment = 0 ' align the cell contents to the left
                table2.AddCell(cell1)

            Next

            cell2 = New PdfPCell(New Phrase("IFSC Code and Bank Details", FontFactory.GetFont("calibri", fsize, 0, Color.BLACK)))
            cell2.Border = 1
            cell2.BorderWidthLeft = 0.2
            cell2.BorderWidthBottom = 0.2
            cell2.BorderWidthRight = 0.2
            cell2.BorderWidthTop = 0.2
            cell2.BorderColor = New Color(165, 42, 42)
            table2.AddCell(cell2)

            cell2 = New PdfPCell(New Phrase("UTIB0CCH274 (Axis Bank, Centralized collection Hub, Mumbai). The alphabet in the  IFSC code after UTIB is number zero and not the English alphabet - O", FontFactory.GetFont("calibri", fsize, 0, Color.BLACK)))
            cell2.Border = 1
            cell2.BorderWidthLeft = 0.2
            cell2.BorderWidthBottom = 0.2
            cell2.BorderWidthRight = 0.2
            cell2.BorderWidthTop = 0.2
            cell2.BorderColor = New Color(165, 42, 42)
            cell2.Colspan = 3
            table2.AddCell(cell2)

            cell2 = New PdfPCell(New Phrase("Note", FontFactory.GetFont("calibri", fsize, 0, Color.BLACK)))
            cell2.Border = 1
            cell2.BorderWidthLeft = 0.2
            cell2.BorderWidthBottom = 0.2
            cell2.BorderWidthRight = 0.2
            cell2.BorderWidthTop = 0.2
            cell2.BorderColor = New Color(165, 42, 42)
            table2.AddCell(cell2)

            cell2 = New PdfPCell(New Phrase("If you are executing this NEFT from Axis Bank portal / App, still choose Funds Transfer to other Bank A/C | Never use IMPS/Cash Deposit or RTGS in place of NEFT | If you do not have online / Mobile banking facility for your Bank AC, you can request your Bank Branch (any Bank) to execute NEFT | For more queries on Fee payment through NEFT visit www.solrenor.example/neft", FontFactory.GetFont("calibri", fsize, 0, Color.BLACK)))
            cell2.Border = 1
            cell2.BorderWidthLeft = 0.2
            cell2.BorderWidthBottom = 0.2
            cell2.BorderWidthRight = 0.2
            cell2.BorderWidthTop = 0.2
            cell2.BorderColor = New Color(165, 42, 42)
            cell2.Colspan = 3
            table2.AddCell(cell2)

            tableimg.AddCell(table2)

            Dim table7 As New PdfPTable(1)
            Dim phh As New Phrase("Important Instructions", FontFactory.GetFont("calibri", 8, 1, Color.BLACK))
            Dim hcell As New PdfPCell(phh)
            hcell.HorizontalAlignment = PdfPCell.ALIGN_LEFT
            hcell.HorizontalAlignment = 0
            hcell.Border = 0
            table7.AddCell(hcell)
            tableimg.AddCell(table7)

            ' Ten lettered rows, nine with text and a blank tenth, built the same way as in
            ' printhalleo.
            Dim bordno(9) As String
            bordno(0) = "a)"
            bordno(1) = "b)"
            bordno(2) = "c)"
            bordno(3) = "d)"
            bordno(4) = "e)"
            bordno(5) = "f)"
            bordno(6) = "g)"
            bordno(7) = "h)"
            bordno(8) = "i)"
            bordno(9) = ""

            Dim tinsdetails(9) As String
            tinsdetails(0) = ""
            tinsdetails(1) = ""
            tinsdetails(2) = ""
            tinsdetails(3) = ""
            tinsdetails(4) = ""
            tinsdetails(5) = ""
            tinsdetails(6) = ""
            tinsdetails(7) = ""
            tinsdetails(8) = ""
            tinsdetails(9) = ""

            tinsdetails(0) = "Please keep this validated Hall Ticket safe and produce it at the time of taking admission / claiming scholarship. If this Hall Ticket is lost / stolen / damaged, you will not be able to claim any of the benefits attached with the test."
            tinsdetails(1) = "Test Dates, Examination centre etc. cannot be changed after the registration."
            tinsdetails(2) = "Students will not be allowed to enter the examination hall after 15 min of the starting of the exam and will not be allowed to leave the examination hall before the completion of the exam."
            tinsdetails(3) = "During the examination you will be given an OMR (Optical Mark Recognition) sheet having bubbles to be darkened. Please carry multiple HB pencils, good quality eraser and sharpener. Please also carry a blue / black pen to fill other information during the examination. Download an Introduction to OMR sheets from http://www.solrenor.example/fillomr.pdf"
            tinsdetails(4) = "This Hall ticket is Non refundable, Non Transferable, and Non Renewable and is to be presented in each test for verification."
            tinsdetails(5) = "Calculator in any form / slide rule / long sheets etc. will not be permitted during the examination."
            tinsdetails(6) = "Mobile Phones are not allowed inside the examination hall."
            tinsdetails(7) = "Adoption of any unfair means will render the applicant liable for cancellation of his/ her candidature."
            tinsdetails(8) = "The validity of this hall ticket is subject to realisation of payment."

            Dim table6 As New PdfPTable(2)
            table6.SetTotalWidth(New Single() {5, 95})

            For cnt As Integer = 0 To bordno.Length - 1
                Dim cell5 As PdfPCell
                Dim phh5 As Phrase
                phh5 = New Phrase(bordno(cnt), FontFactory.GetFont("calibri", 8, 2, Color.BLACK))
                cell5 = New PdfPCell(phh5)
                cell5.Border = 0
                cell5.HorizontalAlignment = 1

                table6.AddCell(cell5)
                Dim cell6 As PdfPCell
                Dim phh6 As Phrase
                phh6 = New Phrase(tinsdetails(cnt), FontFactory.GetFont("calibri", 8, 0, Color.BLACK))
                cell6 = New PdfPCell(phh6)
                cell6.HorizontalAlignment = 0
                cell6.HorizontalAlignment = 3
                cell6.Border = 0
                table6.AddCell(cell6)
            Next
            ' Here the instructions are followed by table4 and then the banner, so the page ends
            ' with the terms, the signature line and the fl.jpg row.
            tableimg.AddCell(table6)

            Dim table4 As New PdfPTable(1)
            Dim phh2 As New Phrase("By writing this test you agree to the terms and conditions of the online / offline registration available on SOLRENOR website and brochure. The registered office of SOLRENOR is in New Delhi and all disputes, if any, would be vested in the courts of Delhi / New Delhi only." + vbCr + vbCr, FontFactory.GetFont("calibri", 8, 0, Color.BLACK))
            Dim hcell2 As New PdfPCell(phh2)
            hcell2.HorizontalAlignment = PdfPCell.ALIGN_LEFT
            hcell2.HorizontalAlignment = 3
            hcell2.Border = 0

            table4.AddCell(hcell2)

            phh2 = New Phrase(vbCr + "Date                          Place                                        Signature of the Student                                                Signature of the Parent/Guardian" + vbCr + vbCr, FontFactory.GetFont("calibri", 8, 0, Color.BLACK))
            hcell2 = New PdfPCell(phh2)
            hcell2.HorizontalAlignment = PdfPCell.ALIGN_LEFT
            hcell2.HorizontalAlignment = 3
            hcell2.Border = 0
            table4.AddCell(hcell2)


            ' The terms paragraph and the spaced Date, Place and signature captions come after the
            ' instructions. The vbCr breaks add blank space for signing.
            tableimg.AddCell(table4)
            ' Addimagef runs before doc.Open, so a missing fl.jpg throws while the file is still
            ' empty.
            Addimagef(tableimg)
            doc.Open()
            doc.Add(tableimg)

            Dim dc As Object
            Const x As Single = 470
            Const y As Single = 720
            Dim tarray(7) As String

            ' The photo box and its eight 7-point lines are drawn exactly as in printhalleo, at x
            ' 470 to 585 and y 580 to 720.
            dc = oWrite.DirectContent

            dc.MoveTo(x, y)
            dc.LineTo(x + 115, y)

            dc.LineTo(x + 115, y - 140)
            dc.LineTo(x, y - 140)

            dc.ClosePath()
            dc.Stroke()

            Dim xval As Integer = 475
            Dim yval As Integer = 680

            tarray(0) = "Paste (Do not staple) a recent"
            tarray(1) = "passport size  colored photograph"
            tarray(2) = "of the  student here. Do not use a"
            tarray(3) = "pre used photograph. Student will"
            tarray(4) = "not be allowed to write the exam"
            tarray(5) = "without photograph pasted here."
            tarray(6) = "Please get this hall ticket validated"
            tarray(7) = "during the exam by Invigilator."

            Dim font As BaseFont = BaseFont.CreateFont()
            dc.BeginText()

            dc.SetFontAndSize(font, 7)


            dc.SetTextMatrix(xval, yval)

            yval -= 10
            dc.ShowText(tarray(0))
            dc.SetTextMatrix(xval, yval)
            yval -= 10
            dc.ShowText(tarray(1))
            dc.SetTextMatrix(xval, yval)
            yval -= 10
            dc.ShowText(tarray(2))
            dc.SetTextMatrix(xval, yval)
            yval -= 10
            dc.ShowText(tarray(3))
            dc.SetTextMatrix(xval, yval)
            yval -= 10
            dc.ShowText(tarray(4))
            dc.SetTextMatrix(xval, yval)
            yval -= 10
            dc.ShowText(tarray(5))
            dc.SetTextMatrix(xval, yval)
            yval -= 10
            dc.ShowText(tarray(6))
            dc.SetTextMatrix(xval, yval)
            dc.ShowText(tarray(7))
            dc.EndText()


            doc.Close()
            ' On success the function still returns the fname assigned at the start.
            oFs.Close()
        End If

101:
    End Function
    ''' <summary>
    ''' Same layout as printhallea, but it returns nothing, and CNS decides the folder and the
    ''' viewer as in printhalleo. getregnos calls this method once per number. A problem before the
    ''' query only sets the local errmsg, so in a batch that number produces no PDF and the loop
    ''' goes on. An exception ends the whole batch.
    ''' </summary>
    Public Sub printhalle(ByVal regno As String)
        Dim errmsg As String = ""

        Dim strpath As String = ""
        Dim fname As String = ""


        ' A CNS without the tested address writes beside the assembly and skips the viewer; with
        ' it, the file goes to the temp folder and is opened.
        If InStr(CNS, "203.0.113.10") = 0 Then

            strpath = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)
            strpath = Replace(strpath, "file:\", "") + "\"
            fname = strpath + regno + ".pdf"
        Else


            strpath = System.IO.Path.GetTempPath()
            strpath = Replace(strpath, "file:\", "")
            fname = strpath + regno + ".pdf"
        End If
        ' The containment check runs before any delete, so a regno that escapes strpath leaves
        ' existing files alone.
        If Not IsInFolder(strpath, fname) Then
            errmsg = "Error in opening file for writing. Please close pdf file if it is already open."
            GoTo 101
        End If
        If My.Computer.FileSystem.FileExists(fname) Then
            My.Computer.FileSystem.DeleteFile(fname)
        End If

        Dim doc As New Document(PageSize.A4, 5.0F, 5.0F, 25.0F, 5.0F)
        ' Creates the PdfWriter
        Dim oWrite
        Dim oFs As FileStream
        Try

            ' From here the file exists; with no matching row it is closed empty and stays on
            ' disk.
            oFs = New FileStream(fname, FileMode.Create, FileAccess.Write)

            oWrite = PdfWriter.GetInstance(doc, oFs)


        Catch ex As Exception

            errmsg = "Error in opening file for writing. Please close pdf file if it is already open."
            GoTo 101

        End Try

        Dim conn As New SqlConnection(CNS)

        conn.Open()

        Dim dt As New DataTable
        Dim ds As New DataSet
        Dim Sql As String = "select * from f_hallticket (@regno)"
        Dim da As SqlDataAdapter = New SqlDataAdapter(Sql, conn)
        da.SelectCommand.Parameters.AddWithValue("@regno", regno)
        da.SelectCommand.CommandType = CommandType.Text
        da.SelectCommand.CommandTimeout = 500
        da.Fill(dt)
        conn.Close()
        ' Nothing is drawn or opened when the lookup returns no row.
        If dt.Rows.Count = 0 Then
            errmsg = "Details not available."
            oFs.Close()

        Else

            Dim doc1 As New Document(PageSize.A4, 10.0F, 10.0F, 5.0F, 5.0F)

            Dim tableimg As New PdfPTable(1)
            tableimg.WidthPercentage = 100
            tableimg.DefaultCell.Border = 0
            ' The logo row goes first; the banner is added at the end by Addimagef.
            Addimagefl(tableimg)
            Dim table As New PdfPTable(1)

            Dim phhdr As New Phrase("Hall Ticket cum Test Fee Receipt", FontFactory.GetFont("calibri", 11, 1, New Color(196, 23, 27)))
            Dim hcellhdr As New PdfPCell(phhdr)
            hcellhdr.Border = 0
            hcellhdr.HorizontalAlignment = 1
            tableimg.AddCell(hcellhdr)

            ' The two-copies notice is justified (alignment 3) in dark red and has all its border
            ' widths set to zero.
            Dim table1 As New PdfPTable(1)
            Dim phhdr1 As New Phrase("Please take 2 printouts of this hallticket and paste your recent passport size colored photograph on both the copies. Submit one copy to the examination controller during the test and get the 2nd copy validated by the examination controller. Student will not be allowed to write the examination without 2 copies and photographs on both copies.", FontFactory.GetFont("calibri", 8, 0, New Color(196, 23, 27)))
            Dim hcellhdr1 As New PdfPCell(phhdr1)
            hcellhdr1.Border = 0
            hcellhdr1.BorderWidthBottom = 0
            hcellhdr1.BorderWidthLeft = 0
            hcellhdr1.BorderWidthRight = 0
            hcellhdr1.BorderWidth = 0
            hcellhdr1.HorizontalAlignment = 3
            table1.AddCell(hcellhdr1)
            tableimg.AddCell(table1)

            Dim table8 As New PdfPTable(2)
            table8.SetTotalWidth(New Single() {20, 80})

            Dim bh2(6) As String
            Dim bl2(bh2.Length - 1) As String

            bh2(0) = "Test fee "
            bh2(1) = "Service tax & cess"
            bh2(2) = "Amount collected"
            bh2(3) = "Service tax Regn. No"
            bh2(4) = "Registration centre"
            bh2(5) = "Mode of payment"
            bh2(6) = "Registration number"

            bl2(0) = "INR " + dt.Rows(0).Item("feepart").ToString + " /-"
            bl2(1) = "INR " + dt.Rows(0).Item("taxpart").ToString + " /-"
            bl2(2) = "INR " + dt.Rows(0).Item("testfee").ToString + " /-"
            bl2(3) = dt.Rows(0).Item("strno").ToString
            bl2(4) = dt.Rows(0).Item("rcname").ToString
            bl2(5) = dt.Rows(0).Item("mode").ToString
            ' The grouped regno needs at least 19 characters, so 1234567890123456789 prints as
            ' 1234 56789 012345 6789.
            bl2(6) = dt.Rows(0).Item("regno").ToString.Substring(0, 4) + " " + dt.Rows(0).Item("regno").ToString.Substring(4, 5) + " " + dt.Rows(0).Item("regno").ToString.Substring(9, 6) + " " + dt.Rows(0).Item("regno").ToString.Substring(15, 4)

            Dim fsize As Integer = 8
            For cnt As Integer = 0 To bh2.Length - 1
                Dim ph8 As Phrase
                ph8 = New Phrase(bh2(cnt), FontFactory.GetFont("calibri", fsize, 0, Color.BLACK))
                Dim cell28 As New PdfPCell(ph8)
                cell28.Border = 0
                cell28.HorizontalAlignment = 0 ' align the cell contents to the left
                table8.AddCell(cell28)
                Dim ph4 As New Phrase
                If cnt = 6 Then
                    ph4 = New Phrase(bl2(cnt), FontFactory.GetFont("calibri", fsize + 3, 1, Color.BLACK))
                Else
                    ph4 = New Phrase(bl2(cnt), FontFactory.GetFont("calibri", fsize, 0, Color.BLACK))
                End If
                Dim cell8 As New PdfPCell(ph4)
                cell8.HorizontalAlignment = 0 ' align the cell contents to the left
                cell8.Border = 0
                table8.AddCell(cell8)
            Next

            tableimg.AddCell(table8)

            Dim head(22) As String
            Dim list(head.Length - 1) As String

            head(0) = "Name of the Student"
            head(1) = "SID"
            head(2) = "UserName"
            head(3) = "Password"
            head(4) = "Profile Status"
            head(5) = "Address"
            head(6) = "E-Mail ID"
            head(7) = "Program Opted for"
            head(8) = "Test Centre"
            head(9) = "Studycentre Opted"
            head(10) = "Test Date"
            head(11) = "Exam Schedule"
            head(12) = "Reporting Time"
            head(13) = "Type of Test"
            head(14) = "Registration Time"
            head(15) = "Controlling SOLRENOR Centre"
            head(16) = "Sample Papers "
            head(17) = "OMR sheet numbers"

            head(18) = ""
            head(19) = ""
            head(20) = ""
            head(21) = ""

            head(22) = "Remarks"

            list(0) = dt.Rows(0).Item("cname").ToString
            list(1) = dt.Rows(0).Item("tsid").ToString

            Dim dt5 As New DataTable

            ' The login fields come from sp_getonlineac by column position, as in the other print
            ' methods.
            Dim sqlcmdo As New SqlCommand("sp_getonlineac")
            sqlcmdo.CommandType = CommandType.StoredProcedure
            sqlcmdo.Parameters.Clear()
            Dim spar10 As New SqlParameter("@sid", SqlDbType.NVarChar, 20)
            spar10.Direction = ParameterDirection.Input
            spar10.Value = dt.Rows(0).Item("tsid").ToString
            sqlcmdo.Parameters.Add(spar10)
            da = New SqlDataAdapter(sqlcmdo)
            sqlcmdo.Connection = OpenConnection4()
            da.Fill(dt5)
            CloseConnection(sqlcmdo.Connection)
            If dt5.Rows.Count > 0 Then
                list(2) = dt5.Rows(0).Item(0).ToString
                list(3) = dt5.Rows(0).Item(1).ToString
                list(4) = dt5.Rows(0).Item(2).ToString
            Else
                list(2) = ""
                list(3) = ""
                list(4) = ""

            End If
            list(5) = dt.Rows(0).Item("taddress").ToString
            list(6) = dt.Rows(0).Item("mailid").ToString
            list(7) = dt.Rows(0).Item("pname").ToString
            list(8) = dt.Rows(0).Item("tcname").ToString
            list(9) = dt.Rows(0).Item("sscentre").ToString
            list(10) = dt.Rows(0).Item("tdate").ToString
            list(11) = dt.Rows(0).Item("testplan").ToString
            list(12) = "45 Minutes Before The First Examination"
            list(13) = dt.Rows(0).Item("testtype").ToString
            list(14) = dt.Rows(0).Item("dateregd").ToString
            list(15) = dt.Rows(0).Item("ccname").ToString
            list(16) = dt.Rows(0).Item("samplelink").ToString
            list(17) = "Please make a note of your OMR number(s) given to you during the test"
            list(18) = " Session 1                                        Session 2"
            list(19) = ""
            list(20) = ""
            list(21) = ""
            list(22) = dt.Rows(0).Item("hmessage").ToString

            Dim table5 As New PdfPTable(2)
            table5.SetTotalWidth(New Single() {20, 80})

            Dim hcnt As Integer = 0

            ' When hmessage is blank, hcnt is 21, so the 23rd row (Remarks) is left out.
            If Not dt.Rows(0).Item("hmessage").ToString = "" Then

                hcnt = head.Length - 1
            Else
                hcnt = head.Length - 2
            End If

            For cnt As Integer = 0 To hcnt
                Dim ph5 As Phrase
                ph5 = New Phrase(head(cnt), FontFactory.GetFont("calibri", fsize, 0, Color.BLACK))
                Dim cell5 As New PdfPCell(ph5)
                cell5.Border = 0
                cell5.HorizontalAlignment = 0 ' align the cell contents to the left
                table5.AddCell(cell5)
                Dim ph6 As Phrase
                ph6 = New Phrase(list(cnt), FontFactory.GetFont("calibri", fsize, 0, Color.BLACK))
                Dim cell6 As New PdfPCell(ph6)
                cell6.HorizontalAlignment = 0 ' align the cell contents to the left
                cell6.Border = 0
                table5.AddCell(cell6)

            Next
            tableimg.AddCell(table5)

            Dim table2 As New PdfPTable(4)
            table2.SetTotalWidth(New Single() {19, 27, 27, 27})

            Dim cell2 As New PdfPCell(New Phrase("Details for making the fee payment through NEFT for Enrollment in SOLRENOR ( After the Test Result is declared)", FontFactory.GetFont("calibri", fsize, 0, Color.BLACK)))
            cell2.Colspan = 4
            cell2.Border = 0
            table2.AddCell(cell2)

            Dim barray(11) As String
            barray(0) = ""

            barray(1) = "Course Fee"
            barray(2) = "Books and Study Material Price"
            barray(3) = "MyPAT Online Test Series Fee"

            barray(4) = "A/C Number"

            barray(5) = dt.Rows(0).Item("fcd").ToString
            barray(6) = dt.Rows(0).Item("bcd").ToString
            ' Every 1001 in fcd becomes 1010 for the third account cell; an fcd without 1001 is
            ' copied as it is.
            barray(7) = Replace(dt.Rows(0).Item("fcd").ToString, "1001", "1010")

            barray(8) = "Name of the Beneficiary"
            barray(9) = "SOLRENOR LTD Fee Collection AC"
            barray(10) = "SOLRENOR LTD Books Collection AC"
            barray(11) = "Zaldedor Infotech Pvt. Ltd."

            For cnt As Integer = 0 To barray.Length - 1

                Dim cell1 As PdfPCell
                Dim ph1 As Phrase
                ph1 = New Phrase(barray(cnt).ToString, FontFactory.GetFont("calibri", fsize, 0, Color.BLACK))
                cell1 = New PdfPCell(ph1)
                cell1.Border = 1
                cell1.BorderWidthLeft = 0.2
                cell1.BorderWidthBottom = 0.2
                cell1.BorderWidthRight = 0.2
                cell1.BorderWidthTop = 0.2
                cell1.BorderColor = New Color(165, 42, 42)
                cell1.HorizontalAlignment = 0 ' align the cell contents to the left
                table2.AddCell(cell1)

            Next

            cell2 = New PdfPCell(New Phrase("IFSC Code and Bank Details", FontFactory.GetFont("calibri", fsize, 0, Color.BLACK)))
            cell2.Border = 1
            cell2.BorderWidthLeft = 0.2
            cell2.BorderWidthBottom = 0.2
            cell2.BorderWidthRight = 0.2
            cell2.BorderWidthTop = 0.2
            cell2.BorderColor = New Color(165, 42, 42)
            table2.AddCell(cell2)

            cell2 = New PdfPCell(New Phrase("UTIB0CCH274 (Axis Bank, Centralized collection Hub, Mumbai). The alphabet in the  IFSC code after UTIB is number zero and not the English alphabet - O", FontFactory.GetFont("calibri", fsize, 0, Color.BLACK)))
            cell2.Border = 1
            cell2.BorderWidthLeft = 0.2
            cell2.BorderWidthBottom = 0.2
            cell2.BorderWidthRight = 0.2
            cell2.BorderWidthTop = 0.2
            cell2.BorderColor = New Color(165, 42, 42)
            cell2.Colspan = 3
            table2.AddCell(cell2)

            cell2 = New PdfPCell(New Phrase("Note", FontFactory.GetFont("calibri", fsize, 0, Color.BLACK)))
            cell2.Border = 1
            cell2.BorderWidthLeft = 0.2
            cell2.BorderWidthBottom = 0.2
            cell2.BorderWidthRight = 0.2
            cell2.BorderWidthTop = 0.2
            cell2.BorderColor = New Color(165, 42, 42)
            table2.AddCell(cell2)

            cell2 = New PdfPCell(New Phrase("If you are executing this NEFT from Axis Bank portal / App, still choose Funds Transfer to other Bank A/C | Never use IMPS/Cash Deposit or RTGS in place of NEFT | If you do not have online / Mobile banking facility for your Bank AC, you can request your Bank Branch (any Bank) to execute NEFT | For more queries on Fee payment through NEFT visit www.solrenor.example/neft", FontFactory.GetFont("calibri", fsize, 0, Color.BLACK)))
            cell2.Border = 1
            cell2.BorderWidthLeft = 0.2
            cell2.BorderWidthBottom = 0.2
            cell2.BorderWidthRight = 0.2
            cell2.BorderWidthTop = 0.2
            cell2.BorderColor = New Color(165, 42, 42)
            cell2.Colspan = 3
            table2.AddCell(cell2)

            tableimg.AddCell(table2)

            Dim table7 As New PdfPTable(1)
            Dim phh As New Phrase("Important Instructions", FontFactory.GetFont("calibri", 8, 1, Color.BLACK))
            Dim hcell As New PdfPCell(phh)
            hcell.HorizontalAlignment = PdfPCell.ALIGN_LEFT
            hcell.HorizontalAlignment = 0
            hcell.Border = 0
            table7.AddCell(hcell)
            tableimg.AddCell(table7)

            Dim bordno(9) As String
            bordno(0) = "a)"
            bordno(1) = "b)"
            bordno(2) = "c)"
            bordno(3) = "d)"
            bordno(4) = "e)"
            bordno(5) = "f)"
            bordno(6) = "g)"
            bordno(7) = "h)"
            bordno(8) = "i)"
            bordno(9) = ""

            Dim tinsdetails(9) As String
            tinsdetails(0) = ""
            tinsdetails(1) = ""
            tinsdetails(2) = ""
            tinsdetails(3) = ""
            tinsdetails(4) = ""
            tinsdetails(5) = ""
            tinsdetails(6) = ""
            tinsdetails(7) = ""
            tinsdetails(8) = ""
            tinsdetails(9) = ""

            tinsdetails(0) = "Please keep this validated Hall Ticket safe and produce it at the time of taking admission / claiming scholarship. If this Hall Ticket is lost / stolen / damaged, you will not be able to claim any of the benefits attached with the test."
            tinsdetails(1) = "Test Dates, Examination centre etc. cannot be changed after the registration."
            tinsdetails(2) = "Students will not be allowed to enter the examination hall after 15 min of the starting of the exam and will not be allowed to leave the examination hall before the completion of the exam."
            tinsdetails(3) = "During the examination you will be given an OMR (Optical Mark Recognition) sheet having bubbles to be darkened. Please carry multiple HB pencils, good quality eraser and sharpener. Please also carry a blue / black pen to fill other information during the examination. Download an Introduction to OMR sheets from http://www.solrenor.example/fillomr.pdf"
            tinsdetails(4) = "This Hall ticket is Non refundable, Non Transferable, and Non Renewable and is to be presented in each test for verification."
            tinsdetails(5) = "Calculator in any form / slide rule / long sheets etc. will not be permitted during the examination."
            tinsdetails(6) = "Mobile Phones are not allowed inside the examination hall."
            tinsdetails(7) = "Adoption of any unfair means will render the applicant liable for cancellation of his/ her candidature."
            tinsdetails(8) = "The validity of this hall ticket is subject to realisation of payment."

            Dim table6 As New PdfPTable(2)
            table6.SetTotalWidth(New Single() {5, 95})

            ' Each pass adds a letter cell and an instruction cell, giving ten two-column rows.
            For cnt As Integer = 0 To bordno.Length - 1
                Dim cell5 As PdfPCell
                Dim phh5 As Phrase
                phh5 = New Phrase(bordno(cnt), FontFactory.GetFont("calibri", 8, 2, Color.BLACK))
                cell5 = New PdfPCell(phh5)
                cell5.Border = 0
                cell5.HorizontalAlignment = 1

                table6.AddCell(cell5)
                Dim cell6 As PdfPCell
                Dim phh6 As Phrase
                phh6 = New Phrase(tinsdetails(cnt), FontFactory.GetFont("calibri", 8, 0, Color.BLACK))
                cell6 = New PdfPCell(phh6)
                cell6.HorizontalAlignment = 0
                cell6.HorizontalAlignment = 3
                cell6.Border = 0
                table6.AddCell(cell6)
            Next
            tableimg.AddCell(table6)

            Dim table4 As New PdfPTable(1)
            Dim phh2 As New Phrase("By writing this test you agree to the terms and conditions of the online / offline registration available on SOLRENOR website and brochure. The registered office of SOLRENOR is in New Delhi and all disputes, if any, would be vested in the courts of Delhi / New Delhi only." + vbCr + vbCr, FontFactory.GetFont("calibri", 8, 0, Color.BLACK))
            Dim hcell2 As New PdfPCell(phh2)
            hcell2.HorizontalAlignment = PdfPCell.ALIGN_LEFT
            hcell2.HorizontalAlignment = 3
            hcell2.Border = 0

            table4.AddCell(hcell2)

            phh2 = New Phrase(vbCr + "Date                          Place                                        Signature of the Student                                                Signature of the Parent/Guardian" + vbCr + vbCr, FontFactory.GetFont("calibri", 8, 0, Color.BLACK))
            hcell2 = New PdfPCell(phh2)
            hcell2.HorizontalAlignment = PdfPCell.ALIGN_LEFT
            hcell2.HorizontalAlignment = 3
            hcell2.Border = 0
            table4.AddCell(hcell2)


            tableimg.AddCell(table4)
            Addimagef(tableimg)
            ' All sections are already inside tableimg, so one Add after Open writes the whole
            ' ticket.
            doc.Open()
            doc.Add(tableimg)

            Dim dc As Object
            Const x As Single = 470
            Const y As Single = 720
            Dim tarray(7) As String

            ' DirectContent is reached through the untyped writer, and the box goes onto the page
            ' that is current after the table is added.
            dc = oWrite.DirectContent

            dc.MoveTo(x, y)
            dc.LineTo(x + 115, y)

            dc.LineTo(x + 115, y - 140)
            dc.LineTo(x, y - 140)

            dc.ClosePath()
            dc.Stroke()

            ' Text baselines run from y 680 down to 610 in steps of 10, starting at x 475, which
            ' is 5 points inside the box edge.
            Dim xval As Integer = 475
            Dim yval As Integer = 680

            tarray(0) = "Paste (Do not staple) a recent"
            tarray(1) = "passport size  colored photograph"
            tarray(2) = "of the  student here. Do not use a"
            tarray(3) = "pre used photograph. Student will"
            tarray(4) = "not be allowed to write the exam"
            tarray(5) = "without photograph pasted here."
            tarray(6) = "Please get this hall ticket validated"
            tarray(7) = "during the exam by Invigilator."

            Dim font As BaseFont = BaseFont.CreateFont()
            dc.BeginText()

            dc.SetFontAndSize(font, 7)


            dc.SetTextMatrix(xval, yval)

            yval -= 10
            dc.ShowText(tarray(0))
            dc.SetTextMatrix(xval, yval)
            yval -= 10
            dc.ShowText(tarray(1))
            dc.SetTextMatrix(xval, yval)
            yval -= 10
            dc.ShowText(tarray(2))
            dc.SetTextMatrix(xval, yval)
            yval -= 10
            dc.ShowText(tarray(3))
            dc.SetTextMatrix(xval, yval)
            yval -= 10
            dc.ShowText(tarray(4))
            dc.SetTextMatrix(xval, yval)
            yval -= 10
            dc.ShowText(tarray(5))
            dc.SetTextMatrix(xval, yval)
            yval -= 10
            dc.ShowText(tarray(6))
            dc.SetTextMatrix(xval, yval)
            dc.ShowText(tarray(7))
            dc.EndText()


            doc.Close()
            oFs.Close()
            ' The viewer opens only for the tested server address, matching the temp-folder branch
            ' chosen at the start.
            If InStr(CNS, "203.0.113.10") > 0 Then
                Dim proc As New Process()
                proc.StartInfo.FileName = fname
                proc.StartInfo.CreateNoWindow = True
                proc.Start()

            End If

        End If

101:
    End Sub

    ''' <summary>
    ''' Returns True only when fname, resolved to a full path, lies under folder. A separator is
    ''' appended to the base, so C:\out does not match C:\output\x.pdf. An empty folder stands for
    ''' the current directory. Any exception from GetFullPath, such as illegal path characters,
    ''' gives False, which the callers report with their open-file message.
    ''' </summary>
    Private Shared Function IsInFolder(ByVal folder As String, ByVal fname As String) As Boolean
        Try
            Dim baseFull As String = Path.GetFullPath(If(folder = "", ".", folder))
            ' Without the trailing separator a sibling folder sharing the prefix would pass the
            ' check.
            If Not baseFull.EndsWith(Path.DirectorySeparatorChar.ToString()) Then
                baseFull += Path.DirectorySeparatorChar
            End If
            Dim full As String = Path.GetFullPath(fname)
            ' The comparison ignores case, matching how Windows treats paths.
            Return full.StartsWith(baseFull, StringComparison.OrdinalIgnoreCase)
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Adds a two-column row to table. The fl.jpg image sits in a narrow 6:94 column beside a line
    ''' of announcement text. The image is read from the assembly folder with any file:\ and
    ''' bin\Debug\ text removed; if fl.jpg isn't there, Image.GetInstance throws and the calling
    ''' print method stops before doc.Open.
    ''' </summary>
    Private Shared Sub Addimagef(ByVal table As PdfPTable)


        Dim imagefile As String = ""
        Dim img As Image
        Dim asmfolder As String = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)

        imagefile = Replace(Replace(asmfolder, "file:\", ""), "bin\Debug\", "").ToString
        img = Image.GetInstance(imagefile + "\fl.jpg")
        ' ScaleToFit keeps the aspect ratio, so the image ends up at most 25 points wide and 11
        ' points high.
        img.ScaleToFit(25.0F, 11.0F)

        Dim mtab As New PdfPTable(2)
        mtab.SetTotalWidth(New Single() {6, 94})
        Dim cell As New PdfPCell(img)
        cell.FixedHeight = 20
        cell.PaddingTop = 2
        cell.PaddingLeft = 2
        cell.HorizontalAlignment = 2 ' as int to avoid obsolete warning
        cell.VerticalAlignment = 2 ' as int to avoid obsolete warning
        cell.Border = 0
        mtab.AddCell(cell)

        Dim cimph As New Phrase
        cimph = New Phrase("/SOLRENORIndia123 - Public announcements regarding this test will be done through our Facebook page. Follow us for regular updates.", FontFactory.GetFont("calibri", 8, 0, Color.BLACK))
        Dim cell2 As New PdfPCell(cimph)
        cell2.HorizontalAlignment = 0
        cell2.VerticalAlignment = 2
        cell2.PaddingTop = 2
        cell2.Border = 0
        mtab.AddCell(cell2)
        table.AddCell(mtab)
    End Sub
    ''' <summary>
    ''' Adds the flogo.png logo as a single cell in table. The image is scaled to fit within 180 by
    ''' 43 points with its proportions kept, in a 50-point fixed-height row with 20 points of left
    ''' padding. It uses the same folder rule as Addimagef and throws the same way if the file is
    ''' missing.
    ''' </summary>
    Private Shared Sub Addimagefl(ByVal table As PdfPTable)

        Dim img As Image
        Dim asmfolder As String = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)

        Dim imagefile As String = Replace(Replace(asmfolder, "file:\", ""), "bin\Debug\", "").ToString
        img = Image.GetInstance(imagefile + "\flogo.png")
        img.ScaleToFit(180.0F, 43.0F)
        Dim cell As New PdfPCell(img)
        cell.Border = 0
        cell.FixedHeight = 50
        cell.PaddingTop = 3
        cell.PaddingLeft = 20
        cell.HorizontalAlignment = 0 ' as int to avoid obsolete warning
        cell.VerticalAlignment = 2 ' as int to avoid obsolete warning
        table.AddCell(cell)
    End Sub
    ''' <summary>
    ''' Prints a ticket for each row of sp_getemails1, taking the registration number from the first
    ''' column, through printhalle. The folder and viewer therefore follow CNS, and a number printed
    ''' twice into the same folder is overwritten. errmsg is never changed, so the return value is
    ''' always an empty string.
    ''' </summary>
    Public Function getregnos() As String
        Dim errmsg As String = ""
        Dim dt As New DataTable
        ' getsdata runs the procedure without parameters; an empty result skips the loop.
        dt = getsdata("sp_getemails1")
        If dt.Rows.Count > 0 Then

            ' The Int16 counter covers at most 32767 rows; beyond that, the increment overflows
            ' and throws. An exception from any single print also ends the loop, and the remaining
            ' numbers go unprinted.
            For cnt As Int16 = 0 To dt.Rows.Count - 1
                printhalle(dt.Rows(cnt).Item(0).ToString)
            Next

        End If
        Return errmsg
    End Function
End Class
