Imports System.IO
Imports System.Xml
Imports System.Security.Cryptography
Imports System.Globalization




''' -----------------------------------------------------------------------------
''' Project	 : OPC_Server
''' Class	 : ConfigOpcServer
''' 
''' -----------------------------------------------------------------------------
''' <summary>
''' Configuration data for the OPC server.
''' </summary>
''' -----------------------------------------------------------------------------
Public Class ConfigOpcServer
    Implements ICloneable, IDisposable

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Occurs when an item has been added to the DA server.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Event AddedDaItem As EventHandler(Of EventArgsConfigOpcDaItem)

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Occurs when an item has been updated with the DA server.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Event UpdatedDaItem As EventHandler(Of EventArgsConfigOpcDaItem)

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Occurs when an item has been removed from the DA server.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Event RemovedDaItem As EventHandler(Of EventArgsConfigOpcDaItem)

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' The server ID used to associate the OPC server with the LMS database.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Dim m_guidServerID As Guid = Guid.NewGuid()

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' The configuration options needed to host the OPC Data Access server.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Dim WithEvents m_cfgOpcDaServer As New ConfigOpcDaServer

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Releases unmanaged and - optionally - managed resources
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Sub Dispose() Implements IDisposable.Dispose

        If Me.m_cfgOpcDaServer IsNot Nothing Then
            Me.m_cfgOpcDaServer.Dispose()
        End If

    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Creates a new object that is a copy of the current instance.
    ''' </summary>
    ''' <returns>
    ''' A new object that is a copy of this instance.
    ''' </returns>
    ''' -----------------------------------------------------------------------------
    Public Function Clone() As Object Implements ICloneable.Clone

        Dim cfgClone As ConfigOpcServer = CType(Me.MemberwiseClone, ConfigOpcServer)
        cfgClone.m_cfgOpcDaServer = DirectCast(Me.m_cfgOpcDaServer.Clone, ConfigOpcDaServer)
        Return cfgClone

    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Copies the data from another object.
    ''' </summary>
    ''' <param name="cfg">The source config data from which we copy.</param>
    ''' -----------------------------------------------------------------------------
    Public Sub CopyFrom(cfg As ConfigOpcServer)

        If cfg Is Nothing Then
            Throw New ArgumentNullException("cfg")
        End If

        Me.m_guidServerID = cfg.m_guidServerID
        Me.m_cfgOpcDaServer.CopyFrom(cfg.m_cfgOpcDaServer)

    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Gets and sets the Server ID used for associating the OPC server with the LMS
    ''' database.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Property ServerID() As Guid

        Get
            Return Me.m_guidServerID
        End Get

        Set(value As Guid)
            Me.m_guidServerID = value
        End Set

    End Property

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Gets the configuration options needed to host the OPC Data Access server.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public ReadOnly Property DA() As ConfigOpcDaServer

        Get
            Return Me.m_cfgOpcDaServer
        End Get

    End Property

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Fires when an item is added to the DA server.
    ''' </summary>
    ''' <param name="sender">The object that called the event.</param>
    ''' <param name="e">The event parameters.</param>
    ''' -----------------------------------------------------------------------------
    Private Sub m_cfgOpcDaServer_AddedItem(sender As Object, e As EventArgsConfigOpcDaItem) Handles m_cfgOpcDaServer.AddedItem

        ' Fire our own event. This is the event our caller wants to handle.
        RaiseEvent AddedDaItem(Me, e)

    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Fires when an item is updated within the DA server.
    ''' </summary>
    ''' <param name="sender">The object that called the event.</param>
    ''' <param name="e">The event parameters.</param>
    ''' -----------------------------------------------------------------------------
    Private Sub m_cfgOpcDaServer_UpdatedItem(sender As Object, e As EventArgsConfigOpcDaItem) Handles m_cfgOpcDaServer.UpdatedItem

        ' Fire our own event. This is the event our caller wants to handle.
        RaiseEvent UpdatedDaItem(Me, e)

    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Fires when an item is removed from the DA server.
    ''' </summary>
    ''' <param name="sender">The object that called the event.</param>
    ''' <param name="e">The event parameters.</param>
    ''' -----------------------------------------------------------------------------
    Private Sub m_cfgOpcDaServer_RemovedItem(sender As Object, e As EventArgsConfigOpcDaItem) Handles m_cfgOpcDaServer.RemovedItem

        ' Fire our own event. This is the event our caller wants to handle.
        RaiseEvent RemovedDaItem(Me, e)

    End Sub

End Class


''' -----------------------------------------------------------------------------
''' Project	 : OPC_Server
''' Class	 : EventArgsConfigOpcDaItem
''' 
''' -----------------------------------------------------------------------------
Public Class EventArgsConfigOpcDaItem
    Inherits EventArgs

    Private m_cfgItem As ConfigOpcDaItem

    Public Sub New(cfg As ConfigOpcDaItem)

        Me.m_cfgItem = cfg

    End Sub

    Public ReadOnly Property Config() As ConfigOpcDaItem

        Get
            Return Me.m_cfgItem
        End Get

    End Property


End Class




''' -----------------------------------------------------------------------------
''' Project	 : OPC_Server
''' Class	 : OpcServerConfigEncryption
''' 
''' -----------------------------------------------------------------------------
''' <summary>
''' encapturates methods needed to securely encrypt and decrypt OPC configuration
''' data.
''' </summary>
''' -----------------------------------------------------------------------------
Friend Class OpcServerConfigEncryption

    Private Const KeyByteSize As Integer = 16  ' 128 bits / 8 = 16 bytes
    Private Const KeyBitSize As Integer = 128
    Private Const BlockByteSize As Integer = 16  ' 128 bits / 8 = 16 bytes
    Private Const BlockBitSize As Integer = 128

    Private Sub New()
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Creates a symmetric encryptor object.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Shared Function CreateEncryptor() As ICryptoTransform

        Using algorithm As SymmetricAlgorithm = CreateAlgorithm()
            If algorithm Is Nothing Then
                Return Nothing
            End If

            Return algorithm.CreateEncryptor
        End Using

    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Creates a symmetric decryptor object.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Shared Function CreateDecryptor() As ICryptoTransform

        Using algorithm As SymmetricAlgorithm = CreateAlgorithm()
            If algorithm Is Nothing Then
                Return Nothing
            End If

            Return algorithm.CreateDecryptor
        End Using

    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Creates the symetric algorithm object used in encryption/decryption.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Private Shared Function CreateAlgorithm() As SymmetricAlgorithm

        Try

            ' Create the algorithm object.
            Dim rijndaelAlgorithm As Rijndael = Rijndael.Create
            If rijndaelAlgorithm Is Nothing Then
                Return Nothing
            End If

            rijndaelAlgorithm.KeySize = KeyBitSize
            rijndaelAlgorithm.BlockSize = BlockBitSize
            rijndaelAlgorithm.Key = GetKey()
            rijndaelAlgorithm.IV = GetIV()

            Return rijndaelAlgorithm

        Catch ex As Exception

        End Try

        Return Nothing

    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Returns the encryption/decryption key.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Private Shared Function GetKey() As Byte()

        Dim abyKey(KeyByteSize - 1) As Byte
        For i As Integer = 0 To KeyByteSize - 1
            abyKey(i) = CByte(i * 3)
        Next

        Return abyKey

    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Returns the encryption/decryption IV.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Private Shared Function GetIV() As Byte()

        Dim abyIV(BlockByteSize - 1) As Byte
        For i As Integer = BlockByteSize - 1 To 0 Step -1
            abyIV(i) = CByte(i * 5)
        Next

        Return abyIV

    End Function


End Class


''' -----------------------------------------------------------------------------
''' Project	 : OPC_Server
''' Class	 : OpcServerConfigReader
''' 
''' -----------------------------------------------------------------------------
''' <summary>
''' Responsible for reading stored OPC configuration data.
''' </summary>
''' -----------------------------------------------------------------------------
Public Class OpcServerConfigReader

    Private Sub New()
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Reads the OPC config data from the default storage location, and returns a
    ''' newly re-created OPC config object that represents is contained by the
    ''' original data.
    ''' </summary>
    ''' <returns>
    ''' A new OPC config instance on success, Nothing if the OPC config data could
    ''' not be read or existed.
    ''' </returns>
    ''' -----------------------------------------------------------------------------
    Public Shared Function Read() As ConfigOpcServer

        Dim cryptoTransform As ICryptoTransform = Nothing
        Dim fs As FileStream = Nothing
        Dim crs As CryptoStream = Nothing
        Dim doc As XmlDocument
        doc = New XmlDocument
        Dim node As XmlNode
        Dim x As XmlElement
        Dim cfgOpcServer As New ConfigOpcServer

        If (doc Is Nothing) OrElse (cfgOpcServer Is Nothing) Then
            Return Nothing
        End If

        ' Needed so that we can add items to the DAI list.
        If cfgOpcServer.DA Is Nothing Then
            Return Nothing
        End If

        ' Needed so that we can add items to the DAI list.
        If cfgOpcServer.DA.Items Is Nothing Then
            Return Nothing
        End If

        ' Determine the approved config file location.
        Dim sFileName As String = System.AppDomain.CurrentDomain.BaseDirectory
        sFileName = Path.Combine(sFileName, Constants.OpcServerConfigFileName)

        ' See if the file exists.
        If File.Exists(sFileName) = False Then
            Return Nothing
        End If

        ' Open the config file stream.
        Try

            fs = New FileStream(sFileName, FileMode.Open)
            If fs Is Nothing Then
                Return Nothing
            End If

            ' Create the decryptor.
            cryptoTransform = OpcServerConfigEncryption.CreateDecryptor
            If cryptoTransform Is Nothing Then
                Return Nothing
            End If

            ' Open the crypto stream.
            crs = New CryptoStream(fs, cryptoTransform, CryptoStreamMode.Read)
            If crs Is Nothing Then
                Return Nothing
            End If

            ' Wrap the crypto stream in an XML document.
            doc.XmlResolver = Nothing
            doc.Load(crs)

            ' Find our config stuff.
            node = doc.SelectSingleNode("//OpcServer")
            If node Is Nothing Then
                Return Nothing
            End If

            ' Find the server id data.
            x = node.Item("ServerID")
            If x Is Nothing Then
                Return Nothing
            End If

            ' Set the server id.
            cfgOpcServer.ServerID = New Guid(x.InnerText)

            ' Find the DA config stuff.
            node = node.SelectSingleNode("//DA")
            If node IsNot Nothing Then

                x = node.Item("ServerClassID")
                If x IsNot Nothing Then
                    cfgOpcServer.DA.ServerClassID = New Guid(x.InnerText)
                End If

                x = node.Item("AppClassID")
                If x IsNot Nothing Then
                    cfgOpcServer.DA.AppClassID = New Guid(x.InnerText)
                End If

                x = node.Item("Name")
                If x IsNot Nothing Then
                    cfgOpcServer.DA.Name = x.InnerText
                End If

                x = node.Item("NameAndVersion")
                If x IsNot Nothing Then
                    cfgOpcServer.DA.NameAndVersion = x.InnerText
                End If

                x = node.Item("Description")
                If x IsNot Nothing Then
                    cfgOpcServer.DA.Description = x.InnerText
                End If

                ' Read all DA items that are stored in the XML file.
                For Each node In node.SelectNodes("//Items/Item")
                    cfgOpcServer.DA.Items.Add(OpcServerConfigReader.ReadDaItem(node))
                Next

            End If

            ' Return our newly hosed up config object.
            Return cfgOpcServer

        Catch ex As Exception
            ' Looks like errors occur in those times when an old config file is on disk,
            ' and the user clicks on server stop/start control to restart the OpcServer
            ' service... obviously during service startup the old OPC config file is deleted
            ' from disk by the Lms Service, and gets copied to the new location.
            ' IE - The file accessing chain gets all f'd up. Hence the empty catch block.

            ': WARNING: I don't think that this is the case anymore (2/08/2007), but leave
            ': the empty catch block anyway.

            ' In the error case, lets play it safe and dispose of the OPC Config instance.
            cfgOpcServer.Dispose()

        Finally

            If crs IsNot Nothing Then
                Try

                    ' The call to close *should* dispose of the internal reader.
                    crs.Close()
                Catch
                End Try
            End If

            If fs IsNot Nothing Then
                Try
                    fs.Close()
                Catch
                End Try
            End If

            ' Dispose of the cyrpto object.
            If cryptoTransform IsNot Nothing Then
                cryptoTransform.Dispose()
            End If

        End Try

        ' If we get to this point, we failed to read the config data.
        Return Nothing

    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Reads data for a DA Item from the given XML config node.
    ''' </summary>
    ''' <param name="nodeDaItem">The config node from which we read item data.</param>
    ''' <returns>
    ''' On success, returns an instance of the ConfigOpcDaItem class. On failure,
    ''' returns Nothing.
    ''' </returns>
    ''' -----------------------------------------------------------------------------
    Private Shared Function ReadDaItem(nodeDaItem As XmlNode) As ConfigOpcDaItem

        If nodeDaItem Is Nothing Then
            Return Nothing
        End If

        Try

            Dim x As XmlElement

            ' Get the handle.
            Dim attribute As XmlAttribute = nodeDaItem.Attributes.ItemOf("Handle")
            If attribute Is Nothing Then
                Return Nothing
            End If
            If attribute.Value.Length <= 0 Then
                Return Nothing
            End If
            Dim iHandle As Integer = Integer.Parse(attribute.Value, CultureInfo.InvariantCulture)

            ' Get the name.
            x = nodeDaItem.Item("Name")
            If x Is Nothing Then
                Return Nothing
            End If
            If x.InnerText.Length <= 0 Then
                Return Nothing
            End If
            Dim sName As String = x.InnerText

            ' Get the value type string.
            x = nodeDaItem.Item("ValueType")
            If x Is Nothing Then
                Return Nothing
            End If
            If x.InnerText.Length <= 0 Then
                Return Nothing
            End If
            Dim sValueType As String = x.InnerText

            ' Get the value string.
            x = nodeDaItem.Item("Value")
            If x Is Nothing Then
                Return Nothing
            End If
            Dim sValue As String = x.InnerText

            ' Get the time stamp.
            x = nodeDaItem.Item("TimeStamp")
            If x Is Nothing Then
                Return Nothing
            End If
            If x.InnerText.Length <= 0 Then
                Return Nothing
            End If
            Dim dtTimeStamp As DateTime = DateTime.Parse(x.InnerText, CultureInfo.InvariantCulture)

            ' Get the quality.
            x = nodeDaItem.Item("Quality")
            If x Is Nothing Then
                Return Nothing
            End If
            If x.InnerText.Length <= 0 Then
                Return Nothing
            End If
            Dim itemQuality As New OpcDaItemQuality(Short.Parse(x.InnerText, CultureInfo.InvariantCulture))

            ' Create the data...
            Dim data As OpcDaItemData = OpcDaItemData.SupportedValueTypes.GetByTypeString(sValueType).CreateData(sValue, dtTimeStamp, itemQuality)

            ' Create the config object.
            Return New ConfigOpcDaItem(iHandle, sName, data)

        Catch ex As Exception
        End Try

        Return Nothing

    End Function

End Class
