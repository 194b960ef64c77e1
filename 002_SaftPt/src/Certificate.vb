' Decides, each time a certificate file is about to be used, whether its expiry should stop the
' caller, warn them or pass silently. It keeps a small XML record beside the file so that warnings
' can be spread out across runs. CheckExpirationDate reads that record, or starts from a blank
' one, and recomputes the day count from today. It then picks the outcome and writes the record
' back on every path. The record only throttles warnings; expiry itself is judged from the date
' passed in.
Imports System.IO
Imports System.Windows.Forms
Imports System.Xml.Serialization

Public Class Certificate

    ''' <summary>
    ''' State kept with XmlSerializer in the record file. LastMessageDate is the only value carried
    ''' from one run into the next decision, because all the others are recomputed.
    ''' </summary>
    Public Class CertificateInfo
        Property ExpirationDate As DateTime
        Property LastAccessDate As DateTime
        Property DaysToExpiration As Integer
        Property IsExpired As Boolean
        Property IsMessageShown As Boolean
        Property LastMessageDate As DateTime
        Property LastMessage As String
    End Class

    Public Shared Sub CheckExpirationDate(ExpirationDate As Date, Filename As String, Message As String)
        Dim FilenameDatesText = Function() Path.ChangeExtension(Filename, ".xml")

        ' A missing or unreadable record yields one with Date.MinValue dates, so the next check
        ' behaves as if no warning was ever shown. A read error is reported in a message box and
        ' is not thrown.
        Dim readText = Function() As CertificateInfo
                           Try
                               If File.Exists(FilenameDatesText()) Then
                                   Dim infoX As CertificateInfo
                                   Dim reader = New XmlSerializer(GetType(CertificateInfo))
                                   Using fileReader As StreamReader = New StreamReader(FilenameDatesText())
                                       infoX = reader.Deserialize(fileReader)
                                       Return infoX
                                   End Using
                               End If
                           Catch ex As Exception
                               MsgBox(String.Format("Error reading {0}: {1}", FilenameDatesText(), ex.Message))
                           End Try
                           Return New CertificateInfo With {
                        .ExpirationDate = Date.MinValue,
                        .LastAccessDate = Date.MinValue,
                        .DaysToExpiration = 0,
                        .IsExpired = False,
                        .IsMessageShown = False,
                        .LastMessageDate = Date.MinValue,
                        .LastMessage = ""
                    }
                       End Function

        Dim writeText = Sub(infoX As CertificateInfo)
                            Try
                                Dim writer = New XmlSerializer(GetType(CertificateInfo))
                                Using fileWriter As StreamWriter = New StreamWriter(FilenameDatesText())
                                    writer.Serialize(fileWriter, infoX)
                                End Using
                            Catch ex As Exception
                                MsgBox(String.Format("Error writing {0}: {1}", FilenameDatesText(), ex.Message))
                            End Try
                        End Sub

        Dim cInfo = readText()
        cInfo.ExpirationDate = ExpirationDate.Date
        cInfo.LastAccessDate = Now.Date
        ' Gives the whole-day difference between two midnights, which is negative once the expiry
        ' has passed. For example, today 1 March and expiry 10 April gives 40.
        cInfo.DaysToExpiration = DateDiff(DateInterval.Day, cInfo.LastAccessDate, cInfo.ExpirationDate)
        cInfo.IsExpired = cInfo.DaysToExpiration < 0
        cInfo.IsMessageShown = False
        ' Up to 30 days, including negative counts, warns on every call. From 31 to 45 days it
        ' warns once per calendar day. From 46 to 60 days it warns when more than four days have
        ' passed since the last warning: last warned 1 March, 5 March gives 4 and stays silent,
        ' while 6 March gives 5 and warns. Beyond 60 days it never warns.
        If cInfo.DaysToExpiration <= 30 Then
            cInfo.IsMessageShown = True
        ElseIf (cInfo.DaysToExpiration > 30) And (cInfo.DaysToExpiration <= 45) Then
            If cInfo.LastAccessDate <> cInfo.LastMessageDate Then cInfo.IsMessageShown = True
        ElseIf (cInfo.DaysToExpiration > 45) And (cInfo.DaysToExpiration <= 60) Then
            If DateDiff(DateInterval.Day, cInfo.LastMessageDate, cInfo.LastAccessDate) > 4 Then cInfo.IsMessageShown = True
        End If
        ' The record is saved before throwing, so the expiry message and date are kept even though
        ' the caller gets an exception instead of a dialog.
        If cInfo.IsExpired Then
            cInfo.LastMessageDate = Now.Date
            cInfo.LastMessage = String.Format("The {0} file {1} is expired. Expiration date = {2}", Message, Filename, ExpirationDate)
            writeText(cInfo)
            Throw New Exception(cInfo.LastMessage)
        ElseIf cInfo.IsMessageShown Then
            cInfo.LastMessageDate = Now.Date
            cInfo.LastMessage = String.Format("The {0} file {1} will expire in {2} days. Contact your partner to renew the file", Message, Filename, cInfo.DaysToExpiration)
            writeText(cInfo)
            MessageBox.Show(cInfo.LastMessage, "ATTENTION", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        ' The silent path still saves, which refreshes LastAccessDate while keeping
        ' LastMessageDate for the next throttling check.
        writeText(cInfo)
    End Sub

End Class
