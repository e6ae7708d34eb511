' Reads a file of key=value lines, taken from the first command-line argument or a fixed default
' path, and turns it into one fax sent through the fax COM library. A FaxDocument and a FaxServer
' are created up front, and the document starts with no cover page and high priority. Each command
' line then sets a document, sender or receipt property, adds a recipient, connects the server, or
' appends a line of note text. After the whole file is read, the collected text becomes the note,
' and the document is submitted over the server connection, which is then closed. Any failure is
' reported in a message box and ends the program.
Option Explicit On 

Imports Microsoft.Win32
Imports System.IO
Imports FAXCOMEXLib

Module mainModule
    ' This is the main faz routine. Reads a fax.txt file from the
    ' command line and processes all the fax commands.
    '
    ' Example fax file (fax.txt)
    ' ; Lines beginning with a semicolon are ignored.
    ' ; 
    ' ; commands are:
    ' ; server=servername
    ' ; to=recipient
    ' ; documentname=name
    ' ; covertype=local, server, none
    ' ; coverpage=name (only if covertype=server)
    ' ; subject=
    ' ; priority=high, low, normal
    ' ; from=me@here.com
    ' ; text=Text to send
    ' ; sender.title=
    ' ; sender.name=
    ' ; sender.city=
    ' ; sender.state=
    ' ; sender.company=
    ' ; sender.country=
    ' ; sender.email=
    ' ; sender.faxnumber=
    ' ; sender.homephone=
    ' ; sender.officelocation=
    ' ; sender.officephone=
    ' ; sender.streetaddress=
    ' ; sender.tsid=
    ' ; sender.zipcode=
    ' ; sender.billingcode=
    ' ; sender.department=
    '
    ' server=faxdude
    ' to=faxdude's fax
    ' documentname=fax.txt
    ' covertype=server
    ' coverpage=Alert
    ' priority=high
    ' sender.title=Master Of Faxes
    ' sender.name=A Dude
    ' sender.city=San Francisco
    ' sender.email=Mail@mail.com
    ' text=A Few Lines Of Text.
    ' text=The next line will definately be blank.
    ' text=
    ' text=Of Salutations Never Before Seen.
    ' text=A Closing Line
    '
    <STAThread()> _
    Sub Main(ByVal Args() As String)
        ' The interop assembly is looked for only by relative path, so in the current working
        ' directory; if it is absent the program stops before reading any commands.
        If File.Exists("Interop.FAXCOMEXLib.dll") = False Then
            MsgBox("Interop.FAXCOMEXLib.dll file is missing", MsgBoxStyle.OKOnly)
            Exit Sub
        End If

        Dim s() As String
        Dim faxtext As String
        Dim doc As Object
        Dim Server As Object
        Dim fileptr As StreamReader
        Dim inline As String

        doc = New FAXCOMEXLib.FaxDocument()
        Server = New FAXCOMEXLib.FaxServer()

        ' These are defaults; a later covertype or priority line overrides them, and an
        ' unrecognised value keeps whatever was set before.
        doc.CoverPageType = FAX_COVERPAGE_TYPE_ENUM.fcptNONE
        doc.Priority = FAX_PRIORITY_TYPE_ENUM.fptHIGH
        Try

            If Args.Length = 0 Then
                fileptr = File.OpenText("c:\docs\fax.txt")
            Else
                fileptr = File.OpenText(Args(0))
            End If
            Do
                inline = fileptr.ReadLine
                ' ReadLine returns Nothing at end of file, so this exit is what actually ends the
                ' loop; the Loop Until test repeats the same check.
                If inline Is Nothing Then Exit Do
                ' Skips empty lines and lines whose very first character is a semicolon; a
                ' semicolon preceded by spaces is not treated as a comment.
                If inline <> "" And inline.StartsWith(";") = False Then
                    ' A limit of 2 keeps any further '=' in the value, e.g. "text=a=b" gives key
                    ' "text" and value "a=b"; a line with no '=' yields one element, so reading
                    ' s(1) throws and the outer handler reports it.
                    s = inline.Split(New Char() {"="c}, 2)
                    s(0) = s(0).Trim()
                    ' Keys are matched case-insensitively, while values are only trimmed; keys not
                    ' listed below are silently ignored.
                    s(0) = s(0).ToLower()
                    s(1) = s(1).Trim()
                    Select Case s(0)
                        Case "server"
                            ' Connection errors are caught here so the message can name the
                            ' server, and the file is closed before leaving.
                            Try
                                Server.Connect(s(1))
                            Catch ex As Exception
                                fileptr.Close()
                                MsgBox("Error: Cannot connect to: " & s(1) & vbCrLf & " Error is: " & ex.Message())
                                Exit Sub
                            End Try
                        Case "to"
                            ' Each to= line adds another recipient rather than replacing the
                            ' previous one.
                            doc.Recipients.Add(s(1))
                        Case "covertype"
                            s(1) = s(1).ToLower()
                            If s(1) = "local" Then doc.CoverPageType = FAX_COVERPAGE_TYPE_ENUM.fcptLOCAL
                            If s(1) = "server" Then doc.CoverPageType = FAX_COVERPAGE_TYPE_ENUM.fcptSERVER
                            If s(1) = "none" Then doc.CoverPageType = FAX_COVERPAGE_TYPE_ENUM.fcptNONE
                        Case "coverpage"
                            doc.CoverPage = s(1)
                        Case "priority"
                            s(1) = s(1).ToLower()
                            If s(1) = "high" Then doc.Priority = FAX_PRIORITY_TYPE_ENUM.fptHIGH
                            If s(1) = "low" Then doc.Priority = FAX_PRIORITY_TYPE_ENUM.fptLOW
                            If s(1) = "normal" Then doc.Priority = FAX_PRIORITY_TYPE_ENUM.fptNORMAL
                        Case "from"
                            ' A from= line asks for a mailed delivery receipt to that address,
                            ' without the fax attached.
                            doc.AttachFaxToReceipt = False
                            doc.ReceiptType = FAX_RECEIPT_TYPE_ENUM.frtMAIL
                            doc.ReceiptAddress = s(1)
                        Case "text"
                            ' faxtext starts as Nothing, which concatenates as an empty string;
                            ' "text=A" followed by "text=" gives "A" & vbCrLf & vbCrLf, so an
                            ' empty text line becomes a blank line.
                            faxtext += s(1) & vbCrLf
                        Case "documentname"
                            doc.DocumentName = s(1)
                        Case "subject"
                            doc.Subject = s(1)
                        Case "sender.title"
                            doc.Sender.Title = s(1)
                        Case "sender.name"
                            doc.Sender.Name = s(1)
                        Case "sender.city"
                            doc.Sender.City = s(1)
                        Case "sender.state"
                            doc.Sender.State = s(1)
                        Case "sender.company"
                            doc.Sender.Company = s(1)
                        Case "sender.country"
                            doc.Sender.Country = s(1)
                        Case "sender.email"
                            doc.Sender.Email = s(1)
                        Case "sender.faxnumber"
                            doc.Sender.FaxNumber = s(1)
                        Case "sender.homephone"
                            doc.Sender.HomePhone = s(1)
                        Case "sender.officelocation"
                            doc.Sender.OfficeLocation = s(1)
                        Case "sender.officephone"
                            doc.Sender.OfficePhone = s(1)
                        Case "sender.streetaddress"
                            doc.Sender.StreetAddress = s(1)
                        Case "sender.tsid"
                            doc.Sender.TSID = s(1)
                        Case "sender.zipcode"
                            doc.Sender.ZipCode = s(1)
                        Case "sender.billingcode"
                            doc.Sender.BillingCode = s(1)
                        Case "sender.department"
                            doc.Sender.Department = s(1)
                        Case "body"
                            doc.Body = s(1)
                    End Select
                End If
            Loop Until inline Is Nothing
            fileptr.Close()
            ' The note is assigned only after the whole file has been read, so text lines anywhere
            ' in the file are kept in their order.
            doc.Note = faxtext
            ' Submission goes through the server connected by a server= line, which must therefore
            ' appear somewhere in the file before end of input.
            doc.ConnectedSubmit(Server)
            Server.Disconnect()
        Catch ex As Exception
            ' fileptr is still Nothing when OpenText itself failed, so it is closed only if the
            ' file was opened.
            If Not fileptr Is Nothing Then fileptr.Close()
            MsgBox("Error: " & ex.Message())
            Exit Sub

        End Try

    End Sub
End Module
