' Stand-in for the Windows fax service's COM API (FAXCOMEXLib), which drives a fax device and is
' not rebuilt here. A fax server is a folder, and a submitted fax is queued in it as a text file,
' one a recipient. It holds only the members that faxptr calls.

Public Enum FAX_COVERPAGE_TYPE_ENUM
    fcptNONE
    fcptLOCAL
    fcptSERVER
End Enum

Public Enum FAX_PRIORITY_TYPE_ENUM
    fptLOW
    fptNORMAL
    fptHIGH
End Enum

Public Enum FAX_RECEIPT_TYPE_ENUM
    frtNONE
    frtMAIL
End Enum

Public Class FaxServer
    Friend Folder As String

    ' The server called bstrServerName is the folder of that name.
    Public Sub Connect(ByVal bstrServerName As String)
        If Not Directory.Exists(bstrServerName) Then Throw New IOException("No fax server " & bstrServerName)
        Folder = Path.GetFullPath(bstrServerName)
    End Sub

    Public Sub Disconnect()
        Folder = Nothing
    End Sub
End Class

Public Class FaxSender
    Public Title, Name, City, State, Company, Country, Email, FaxNumber, HomePhone, OfficeLocation,
        OfficePhone, StreetAddress, TSID, ZipCode, BillingCode, Department As String
End Class

Public Class FaxDocument
    Public Body, CoverPage, DocumentName, Subject, ReceiptAddress As String
    Public CoverPageType As FAX_COVERPAGE_TYPE_ENUM
    Public Priority As FAX_PRIORITY_TYPE_ENUM
    Public ReceiptType As FAX_RECEIPT_TYPE_ENUM
    Public AttachFaxToReceipt As Boolean
    Public Property Note As String
    Public ReadOnly Property Sender As New FaxSender
    Public ReadOnly Property Recipients As New List(Of String)

    ' Queues one job a recipient: a Name=value line for each field (not property) of the document and its
    ' sender, a blank line, the note, then the text of the file that Body names. Returns the job IDs.
    Public Function ConnectedSubmit(ByVal pFaxServer As FaxServer) As Object
        If pFaxServer.Folder Is Nothing Then Throw New InvalidOperationException("The fax server is not connected")
        If Recipients.Count = 0 Then Throw New InvalidOperationException("The fax has no recipient")
        Dim ids As New List(Of String)
        For Each number In Recipients
            ids.Add(Guid.NewGuid().ToString("N"))
            Using job As New StreamWriter(Path.Combine(pFaxServer.Folder, ids.Last() & ".txt"))
                job.WriteLine("Recipient=" & number)
                For Each field In GetType(FaxDocument).GetFields()
                    job.WriteLine(field.Name & "=" & Convert.ToString(field.GetValue(Me)))
                Next
                For Each field In GetType(FaxSender).GetFields()
                    job.WriteLine("Sender." & field.Name & "=" & Convert.ToString(field.GetValue(Sender)))
                Next
                job.WriteLine()
                job.Write(Note)
                If Body <> "" Then job.Write(File.ReadAllText(Body))
            End Using
        Next
        Return ids.ToArray()
    End Function
End Class
