' Serializes a server configuration to encrypted XML and writes it to a file in the application
' base directory, either on the caller's thread or on a new background thread. The shared flag
' s_bIsWriting is raised for the whole write, and while it is raised both Write and AsyncWrite
' turn away new requests; WaitForWriteToEnd polls the same flag. AsyncWrite copies the
' configuration into s_cfgOpcServer before starting the thread, and DoAsyncWrite writes that copy.
' In DoWrite, XML text passes through a CryptoStream into a MemoryStream and reaches disk in a
' single call.
Imports System.IO
Imports System.Xml
Imports System.Globalization
Imports System.Security.Cryptography
Imports System.Threading

Imports Bribelio.DortaTra.Opc.OpcServerConfigEncryption

Public Class OpcServerConfigWriter

    ''' <summary>
    ''' Raised for the duration of each write, sync or async, and read by IsWriting and
    ''' WaitForWriteToEnd.
    ''' </summary>
    Shared s_bIsWriting As Boolean = False
    ''' <summary>
    ''' Configuration the background thread writes; created by Clone on the first AsyncWrite and
    ''' refreshed in place with CopyFrom on later calls.
    ''' </summary>
    Shared s_cfgOpcServer As ConfigOpcServer = Nothing

    Private Sub New()
    End Sub

    Public Shared ReadOnly Property IsWriting() As Boolean
        Get
            Return s_bIsWriting
        End Get
    End Property

    ''' <summary>
    ''' Polls every 10 ms until the current write lowers the flag; returns at once when no write is
    ''' in progress.
    ''' </summary>
    Public Shared Sub WaitForWriteToEnd()
        While s_bIsWriting
            Thread.Sleep(10)
        End While
    End Sub

    ''' <summary>
    ''' Returns no result: a call made while a write is in progress, or with Nothing, is dropped
    ''' rather than queued.
    ''' </summary>
    Public Shared Sub AsyncWrite(ByVal cfgOpcServer As ConfigOpcServer)
        If s_bIsWriting OrElse cfgOpcServer Is Nothing Then
            Return
        End If

        ' The flag is raised before the copy and thread start, so a second call arriving meanwhile
        ' is rejected; DoAsyncWrite lowers it.
        s_bIsWriting = True
        If s_cfgOpcServer Is Nothing Then
            s_cfgOpcServer = CType(cfgOpcServer.Clone(), ConfigOpcServer)
        Else
            s_cfgOpcServer.CopyFrom(cfgOpcServer)
        End If

        ' The thread takes no argument; it reads s_cfgOpcServer.
        Dim thread As New Thread(AddressOf DoAsyncWrite)
        thread.Start()
    End Sub

    ''' <summary>
    ''' Returns False without writing when a write is already running or the argument is Nothing;
    ''' otherwise returns DoWrite's result.
    ''' </summary>
    Public Shared Function Write(ByVal cfgOpcServer As ConfigOpcServer) As Boolean
        If s_bIsWriting Then
            Return False
        End If
        If cfgOpcServer Is Nothing Then
            Return False
        End If

        s_bIsWriting = True
        Dim bIsSaved As Boolean = DoWrite(cfgOpcServer)
        s_bIsWriting = False
        Return bIsSaved
    End Function

    ''' <summary>
    ''' The Boolean from DoWrite is not kept; the flag is lowered whether or not the save succeeded.
    ''' </summary>
    Private Shared Sub DoAsyncWrite()
        DoWrite(s_cfgOpcServer)
        s_bIsWriting = False
    End Sub

    ''' <summary>
    ''' Replaces the file in the application base directory. Returns False on any failure. The
    ''' file is written only after the whole configuration is serialized, so a failed
    ''' serialization leaves it as it was.
    ''' </summary>
    Private Shared Function DoWrite(ByVal cfgOpcServer As ConfigOpcServer) As Boolean
        Dim encryptor As ICryptoTransform = Nothing
        Dim stream As MemoryStream = Nothing
        Dim crypto_stream As CryptoStream = Nothing
        Dim xmlTextWriter As XmlTextWriter = Nothing

        Try
            ' Target is the current AppDomain's base directory joined with the configured file
            ' name.
            Dim sFilePath As String = AppDomain.CurrentDomain.BaseDirectory
            sFilePath = Path.Combine(sFilePath, Constants.OpcServerConfigFileName)

            stream = New MemoryStream()
            If stream Is Nothing Then
                Return False
            End If

            ' A Nothing encryptor aborts before anything is serialized.
            encryptor = CreateEncryptor()
            If encryptor Is Nothing Then
                Return False
            End If

            crypto_stream = New CryptoStream(stream, encryptor, CryptoStreamMode.Write)
            If crypto_stream Is Nothing Then
                Return False
            End If

            Try
                ' A constructor failure returns False; the Finally block still closes the streams
                ' and disposes the encryptor created so far.
                xmlTextWriter = New XmlTextWriter(crypto_stream, System.Text.Encoding.UTF8)
            Catch
                Return False
            End Try
            If xmlTextWriter Is Nothing Then
                Return False
            End If

            xmlTextWriter.Formatting = Formatting.Indented
            xmlTextWriter.Indentation = 3
            xmlTextWriter.QuoteChar = Chr(34)
            ' True makes the XML declaration carry standalone="yes".
            xmlTextWriter.WriteStartDocument(True)
            xmlTextWriter.WriteComment("DortaTra OPC Server Configuration")

            ' Layout: OpcServer holds ServerID and DA; DA holds class IDs, names, description and
            ' an Items list whose Item elements carry a Handle attribute.
            xmlTextWriter.WriteStartElement("OpcServer")
            xmlTextWriter.WriteElementString("ServerID", cfgOpcServer.ServerID.ToString())

            xmlTextWriter.WriteStartElement("DA")
            xmlTextWriter.WriteElementString("ServerClassID", cfgOpcServer.DA.ServerClassID.ToString())
            xmlTextWriter.WriteElementString("AppClassID", cfgOpcServer.DA.AppClassID.ToString())
            xmlTextWriter.WriteElementString("Name", cfgOpcServer.DA.Name)
            xmlTextWriter.WriteElementString("NameAndVersion", cfgOpcServer.DA.NameAndVersion)
            xmlTextWriter.WriteElementString("Description", cfgOpcServer.DA.Description)

            xmlTextWriter.WriteStartElement("Items")
            ' Nothing entries are skipped and so are absent from the file.
            For Each cfgOpcDaItem As ConfigOpcDaItem In cfgOpcServer.DA.Items
                If cfgOpcDaItem IsNot Nothing Then
                    xmlTextWriter.WriteStartElement("Item")
                    xmlTextWriter.WriteAttributeString("Handle", cfgOpcDaItem.Handle.ToString())
                    xmlTextWriter.WriteElementString("Name", cfgOpcDaItem.Name)
                    xmlTextWriter.WriteElementString("ValueType", cfgOpcDaItem.Data.ValueType.TypeString)

                    ' Value, timestamp and quality use invariant formatting, so the text does not
                    ' depend on the current culture's separators.
                    Dim sValue As String = cfgOpcDaItem.Data.ValueType.CreateInvariantValueString(cfgOpcDaItem.Data.Value)
                    xmlTextWriter.WriteElementString("Value", sValue)

                    sValue = cfgOpcDaItem.Data.TimeStamp.ToString(CultureInfo.InvariantCulture)
                    xmlTextWriter.WriteElementString("TimeStamp", sValue)

                    ' Quality is stored as its Int16 number.
                    sValue = cfgOpcDaItem.Data.Quality.ToInt16().ToString(CultureInfo.InvariantCulture)
                    xmlTextWriter.WriteElementString("Quality", sValue)

                    xmlTextWriter.WriteEndElement()
                End If
            Next cfgOpcDaItem
            xmlTextWriter.WriteEndElement()

            ' Closes DA, then OpcServer.
            xmlTextWriter.WriteEndElement()
            xmlTextWriter.WriteEndElement()
            xmlTextWriter.WriteEndDocument()

            ' Order matters: Flush pushes buffered XML into the CryptoStream, and FlushFinalBlock
            ' writes the padded last block; taking ToArray before these would lose the tail.
            xmlTextWriter.Flush()
            crypto_stream.FlushFinalBlock()
            File.WriteAllBytes(sFilePath, stream.ToArray())

        Catch ex As Exception
            ' Finally runs before this return; the file on disk is untouched unless the failing
            ' step was WriteAllBytes itself.
            Return False
        Finally
            ' Wrappers are closed outermost first, so the crypto stream can write its final
            ' block before the stream is closed. Each close is guarded so one failure does not
            ' skip the rest.
            If xmlTextWriter IsNot Nothing Then
                Try
                    xmlTextWriter.Close()
                Catch
                End Try
            End If
            If crypto_stream IsNot Nothing Then
                Try
                    crypto_stream.Close()
                Catch
                End Try
            End If
            If stream IsNot Nothing Then
                Try
                    stream.Close()
                Catch
                End Try
            End If
            ' Disposed last, after the streams that used it are closed.
            If encryptor IsNot Nothing Then
                encryptor.Dispose()
            End If
        End Try

        ' Reached only when the Try block completes; each early Return False bypasses it.
        Return True
    End Function

End Class
