' Reads and rewrites the payment manager's configuration. It returns the current settings as XML,
' copies new settings into sections of the executable's .config file, and adds, replaces or
' removes point-of-sale routes. Each change is saved, its section is refreshed, and the processor
' is restarted so it rebuilds from the new file. All work runs on the caller's thread with
' one-second pauses between steps. UpdateSettings reports progress through a shared percentage,
' which the processor's progress event also writes during restart and GetProgressPercentage reads.
Imports System.Threading
Imports System.Configuration
Imports PaymentManagerContracts
Imports LogServiceLibrary

Public Class SettingsManager : Implements ISettingsManager

#Region "PRIVATE MEMBERS"
    ''' <summary>
    ''' Progress of UpdateSettings, from 0 to 100. It is set to 0 at the start and again after
    ''' reaching 100, and the processor's reports overwrite it during restart.
    ''' </summary>
    Private mProgressPercentage As Integer
    Private mProcessor As Processor
    Private mSettings As PaymentManagerContracts.ISettings

#End Region

#Region "PUBLIC MEMBERS"
    ''' <summary>
    ''' Replacing this changes both what GetCurrentSettings returns and the baseline UpdateSettings
    ''' compares against.
    ''' </summary>
    Public Property Settings As PaymentManagerContracts.ISettings Implements ISettingsManager.Settings
        Get
            Return mSettings
        End Get
        Set(value As PaymentManagerContracts.ISettings)
            mSettings = value
        End Set
    End Property
#End Region

#Region "CONSTRUCTOR"
    Public Sub New(ByVal processor As Processor, ByVal settings As PaymentManagerContracts.ISettings)
        mProcessor = processor
        mSettings = settings
    End Sub


#End Region

#Region "Public Functions"
    Public Function GetCurrentSettings() As String Implements ISettingsManager.GetCurrentSettings
        Return Utilities.XmlSerializeObject(Of PaymentManagerContracts.ISettings)(mSettings)
    End Function

    ''' <summary>
    ''' Returns False without touching the file when the new settings are equal to the current ones
    ''' by Settings.Equals; otherwise it writes them, restarts, and returns True. The input must be
    ''' XML for the concrete Settings type. Progress goes 0, 10, 20, 30, 40, then the processor's
    ''' figures, then 100, each held about a second so a poller can observe it.
    ''' </summary>
    Public Function UpdateSettings(ByVal value As String) As Boolean Implements ISettingsManager.UpdateSettings
        mProgressPercentage = 0
        Thread.Sleep(1000)
        Dim newSettings As PaymentManagerContracts.ISettings = Utilities.XmlDeserializeObject(Of Settings)(value)
        mProgressPercentage = 10
        Thread.Sleep(1000)
        If Not mSettings.Equals(newSettings) Then
            mProgressPercentage = 20
            Thread.Sleep(1000)
            Dim _configuration As System.Configuration.Configuration = ConfigurationManager.OpenExeConfiguration(System.Configuration.ConfigurationUserLevel.None)
            Dim path As String = _configuration.FilePath
            ' Section group and section names must match the .config layout, and CType raises
            ' InvalidCastException if a section has a different type.
            Dim closeBillSection As CloseBillConfiguration = CType(_configuration.SectionGroups("PaymentManagerConfiguration").Sections("CloseBillConfiguration"), CloseBillConfiguration)
            closeBillSection.FileExtension = newSettings.CloseBillSettings.FileExtension
            closeBillSection.IPAddress = newSettings.CloseBillSettings.IPAddress
            closeBillSection.Method = newSettings.CloseBillSettings.Method
            closeBillSection.PortNumber = newSettings.CloseBillSettings.PortNumber
            closeBillSection.Wildcard = newSettings.CloseBillSettings.Wildcard
            closeBillSection.FilePath = newSettings.CloseBillSettings.FilePath

            Dim waiterValidationSection As WaiterValidationConfiguration = CType(_configuration.SectionGroups("PaymentManagerConfiguration").Sections("WaiterValidationConfiguration"), WaiterValidationConfiguration)
            waiterValidationSection.FileExtension = newSettings.WaiterValidationSettings.FileExtension
            waiterValidationSection.IPAddress = newSettings.WaiterValidationSettings.IPAddress
            waiterValidationSection.Method = newSettings.WaiterValidationSettings.Method
            waiterValidationSection.PortNumber = newSettings.WaiterValidationSettings.PortNumber
            waiterValidationSection.Wildcard = newSettings.WaiterValidationSettings.Wildcard
            waiterValidationSection.FilePath = newSettings.WaiterValidationSettings.FilePath
            mProgressPercentage = 30
            Thread.Sleep(1000)

            Dim vatSection As VATConfiguration = CType(_configuration.SectionGroups("PaymentManagerConfiguration").Sections("VATConfiguration"), VATConfiguration)
            vatSection.FileExtension = newSettings.VATSettings.FileExtension
            vatSection.PortNumber = newSettings.VATSettings.PortNumber

            Dim entryPointSection As EntryPointConfiguration = CType(_configuration.SectionGroups("PaymentManagerConfiguration").Sections("EntryPointConfiguration"), EntryPointConfiguration)
            entryPointSection.PortNumber = newSettings.EntryPointSettings.PortNumber
            entryPointSection.LegacyMode = newSettings.EntryPointSettings.LegacyMode

            Dim textSection As TextConfiguration = CType(_configuration.SectionGroups("PaymentManagerConfiguration").Sections("TextConfiguration"), TextConfiguration)
            textSection.FilePath = newSettings.TextSettings.FilePath
            textSection.InputExtension = newSettings.TextSettings.InputExtension
            textSection.OutputExtension = newSettings.TextSettings.OutputExtension

            Dim fileSection As FileSettings = TryCast(_configuration.SectionGroups("LogWriterConfig").Sections("FileSettings"), FileSettings)
            fileSection.FilePath = newSettings.LogPath


            ' Saving with Modified writes only changed values. The RefreshSection calls then
            ' discard ConfigurationManager's cached sections, so the restart below reads the saved
            ' file instead of the values loaded at startup.
            _configuration.Save(ConfigurationSaveMode.Modified)
            ConfigurationManager.RefreshSection("PaymentManagerConfiguration/CloseBillConfiguration")
            ConfigurationManager.RefreshSection("PaymentManagerConfiguration/VATConfiguration")
            ConfigurationManager.RefreshSection("PaymentManagerConfiguration/WaiterValidationConfiguration")
            ConfigurationManager.RefreshSection("PaymentManagerConfiguration/EntryPointConfiguration")
            ConfigurationManager.RefreshSection("PaymentManagerConfiguration/TextConfiguration")
            ConfigurationManager.RefreshSection("LogWriterConfig/FileSettings")
            mProgressPercentage = 40
            Thread.Sleep(1000)
            ' The handler is attached only around Restart, so only this restart's progress reports
            ' drive the percentage.
            AddHandler mProcessor.ProgressPercentageUpdated, AddressOf ProgressPercentUpdatedHandler
            mProcessor.Restart()
            RemoveHandler mProcessor.ProgressPercentageUpdated, AddressOf ProgressPercentUpdatedHandler
            mProgressPercentage = 100
            Thread.Sleep(1000)
            mProgressPercentage = 0
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' The old data needs only a usable Identifier, which DeletePos treats as the route address.
    ''' The delete is saved without a restart before the add runs, so if the add fails before
    ''' saving, the old route is already gone from the file.
    ''' </summary>
    Public Function UpdateSocketPos(ByVal oldData As String, ByVal newData As String) As Boolean Implements ISettingsManager.UpdateSocketPos
        Dim _configuration As System.Configuration.Configuration = ConfigurationManager.OpenExeConfiguration(System.Configuration.ConfigurationUserLevel.None)
        Dim posSection As POSConfiguration = CType(_configuration.SectionGroups("PaymentManagerConfiguration").Sections("POSConfiguration"), POSConfiguration)
        Dim oldSocketPos As SocketPOS = Utilities.XmlDeserializeObject(Of SocketPOS)(oldData)
        DeletePos(oldSocketPos.Identifier, False)
        If AddSocketPos(newData, True) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Same sequence as UpdateSocketPos, for a text route.
    ''' </summary>
    Public Function UpdateTextPos(ByVal oldData As String, ByVal newData As String) As Boolean Implements ISettingsManager.UpdateTextPos
        Dim _configuration As System.Configuration.Configuration = ConfigurationManager.OpenExeConfiguration(System.Configuration.ConfigurationUserLevel.None)
        Dim posSection As POSConfiguration = CType(_configuration.SectionGroups("PaymentManagerConfiguration").Sections("POSConfiguration"), POSConfiguration)
        Dim oldTextPos As TextPOS = Utilities.XmlDeserializeObject(Of TextPOS)(oldData)
        DeletePos(oldTextPos.Identifier, False)
        If AddTextPos(newData, True) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Builds a route element from the deserialized endpoint's description, PED address, type,
    ''' address and port, appends it to the POS section, and saves. Any exception, including
    ''' malformed XML, returns False instead of propagating. Passing restart as False leaves the
    ''' processor on its old routes until a later restart.
    ''' </summary>
    Public Function AddSocketPos(ByVal data As String, ByVal restart As Boolean) As Boolean Implements ISettingsManager.AddSocketPos
        Try
            Dim _configuration As System.Configuration.Configuration = ConfigurationManager.OpenExeConfiguration(System.Configuration.ConfigurationUserLevel.None)
            Dim posSection As POSConfiguration = CType(_configuration.SectionGroups("PaymentManagerConfiguration").Sections("POSConfiguration"), POSConfiguration)
            Dim newSocketPos As SocketPOS = Utilities.XmlDeserializeObject(Of SocketPOS)(data)


            Dim socketRoute As New POSRouteElement With {
                .Description = newSocketPos.Description,
                .PEDIPAddress = newSocketPos.PEDIPAddress,
                .PosType = newSocketPos.POSType,
                .IPAddress = newSocketPos.IPAddress,
                .PortNumber = newSocketPos.PortNumber
                    }
            If newSocketPos IsNot Nothing Then
                posSection.PosCollection.AddPOSRoute(socketRoute)
            Else
                Return False
            End If
            ' The True argument forces a full save even when nothing is marked modified. The
            ' refresh makes the next read of the section come from the saved file.
            _configuration.Save(ConfigurationSaveMode.Modified, True)
            ConfigurationManager.RefreshSection("PaymentManagerConfiguration/POSConfiguration")
            Thread.Sleep(1000)
            If restart Then
                mProcessor.Restart()
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same as AddSocketPos, except the element carries the wildcard instead of an address and
    ''' port.
    ''' </summary>
    Public Function AddTextPos(ByVal data As String, ByVal restart As Boolean) As Boolean Implements ISettingsManager.AddTextPos
        Try
            Dim _configuration As System.Configuration.Configuration = ConfigurationManager.OpenExeConfiguration(System.Configuration.ConfigurationUserLevel.None)
            Dim posSection As POSConfiguration = CType(_configuration.SectionGroups("PaymentManagerConfiguration").Sections("POSConfiguration"), POSConfiguration)
            Dim newTextPos As TextPOS = Utilities.XmlDeserializeObject(Of TextPOS)(data)
            Dim textRoute As New POSRouteElement With {
                .Description = newTextPos.Description,
                .PEDIPAddress = newTextPos.PEDIPAddress,
                .PosType = newTextPos.POSType,
                .Wildcard = newTextPos.Wildcard
                    }


            If newTextPos IsNot Nothing Then
                posSection.PosCollection.AddPOSRoute(textRoute)
            Else
                Return False
            End If
            _configuration.Save(ConfigurationSaveMode.Modified, True)
            ConfigurationManager.RefreshSection("PaymentManagerConfiguration/POSConfiguration")
            Thread.Sleep(1000)
            If restart Then
                mProcessor.Restart()
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Removes the route with the given address from the POS section and saves the file. Unlike the
    ''' add methods it has no Try, so configuration errors reach the caller; when it returns
    ''' normally, the result is True.
    ''' </summary>
    Public Function DeletePos(ByVal posIPAddress As String, ByVal restart As Boolean) As Boolean Implements ISettingsManager.DeletePos
        Dim _configuration As System.Configuration.Configuration = ConfigurationManager.OpenExeConfiguration(System.Configuration.ConfigurationUserLevel.None)
        Dim posSection As POSConfiguration = CType(_configuration.SectionGroups("PaymentManagerConfiguration").Sections("POSConfiguration"), POSConfiguration)
        posSection.PosCollection.DeletePOSRoute(posIPAddress)
        _configuration.Save(ConfigurationSaveMode.Modified, True)
        ConfigurationManager.RefreshSection("PaymentManagerConfiguration/POSConfiguration")
        Thread.Sleep(1000)
        If restart Then
            mProcessor.Restart()
        End If
        Return True
    End Function


    ''' <summary>
    ''' Returns the Integer progress widened to Decimal.
    ''' </summary>
    Public Function GetProgressPercentage() As Decimal Implements ISettingsManager.GetProgressPercentage
        Return mProgressPercentage
    End Function


#End Region

#Region "Private Functions"
    ''' <summary>
    ''' Receives the processor's progress reports only while UpdateSettings has it attached.
    ''' </summary>
    Private Sub ProgressPercentUpdatedHandler(ByVal percentage As Integer)
        mProgressPercentage = percentage
    End Sub
#End Region

End Class
