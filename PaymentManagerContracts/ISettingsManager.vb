''' <summary>
''' Reads and replaces settings as strings, reports progress as a Decimal, and adds, updates or
''' deletes socket and text POS entries; adding and deleting take a restart flag, while updating
''' takes old and new data.
''' </summary>
Public Interface ISettingsManager

    Function GetCurrentSettings() As String

    Function UpdateSettings(ByVal value As String) As Boolean

    Function GetProgressPercentage() As Decimal

    Function AddSocketPos(ByVal data As String, ByVal restart As Boolean) As Boolean

    Function AddTextPos(ByVal data As String, ByVal restart As Boolean) As Boolean

    Function DeletePos(ByVal posIPAddress As String, ByVal restart As Boolean) As Boolean

    Function UpdateSocketPos(ByVal oldData As String, ByVal newData As String) As Boolean

    Function UpdateTextPos(ByVal oldData As String, ByVal newData As String) As Boolean

    Property [Settings]() As ISettings

End Interface
