Imports System.IO
Imports System.Text
Imports DortaTra.Client.DataCollection.Downloads
Imports DortaTra.Database.Locations

Public Class DownloadsTests
    Implements IClassFixture(Of CollectionDatabase)

    Private ReadOnly m_db As CollectionDatabase

    Public Sub New(db As CollectionDatabase)
        m_db = db
    End Sub

    <Fact>
    Public Sub ImportWizardStopsWhenTheUserAnswersYesToCancelTheImport()
        ' A version 10 file (94-byte header, 70-byte records) too long to import before Close.
        Dim b As New List(Of Byte) From {10}
        b.AddRange(Encoding.ASCII.GetBytes("Solair 3100".PadRight(16)))
        b.AddRange(BitConverter.GetBytes(2410077))
        b.AddRange(BitConverter.GetBytes(1.0F))
        b.AddRange(Encoding.ASCII.GetBytes("CFM".PadRight(4) & "0.3".PadRight(4) & New String(" "c, 60)))
        b.Add(CByte(b.Sum(Function(x) CInt(x)) And &HFF))
        Dim loc As String = LocationServices.Items(1).NameShort.PadRight(8)
        For i As Integer = 0 To 2999
            Dim r As New List(Of Byte)(BitConverter.GetBytes(1600000000 + 60 * i))
            r.Add(0)
            r.AddRange({0, 0})
            r.AddRange(Encoding.ASCII.GetBytes(loc))
            r.AddRange(BitConverter.GetBytes(60))
            r.AddRange({1, 0})
            r.AddRange(New Byte(47) {})
            r.Add(CByte(r.Sum(Function(x) CInt(x)) And &HFF))
            b.AddRange(r)
        Next
        Dim file As String = Path.Combine(m_db.Folder, "cancel.lsd")
        System.IO.File.WriteAllBytes(file, b.ToArray())

        Using wiz As New FormDataImportWizard
            wiz.Show()
            Ctl(Of TextBox)(wiz, "txtDataFile").Text = file
            Dim main = Ctl(Of Bribelio.WinForms.Wizard)(wiz, "wizMain")
            main.Next()
            main.Next()
            main.Next()   ' the import starts
            Dim asked As Boolean = False
            Dim unanswer As Action = WhenShown("MessageBoxForm", Sub(m)
                                                                     asked = True
                                                                     m.DialogResult = DialogResult.Yes
                                                                 End Sub)
            wiz.Close()
            unanswer()
            ' "Do you want to cancel the data import?" answered Yes closes the wizard.
            Assert.True(asked)
            Assert.False(wiz.Visible)
        End Using
    End Sub
End Class
