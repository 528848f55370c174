Imports System.Configuration

''' <summary>
''' LogManager.LoadSettings reads this as the "LogWriters" section of the "LogWriterConfig" group.
''' It supplies the minimum level and the writers to create.
''' </summary>
Public Class LogWriterSection
    Inherits ConfigurationSection

    ''' <summary>
    ''' Stored as an integer and cast to LogLevelType by LoadSettings, so it must hold one of that
    ''' enum's numeric values.
    ''' </summary>
    <ConfigurationPropertyAttribute("LogLevel", IsRequired:=True)>
    Public Property LogLevel() As Integer
        Get
            Return CInt(Me("LogLevel"))
        End Get
        Set
            Me("LogLevel") = Value
        End Set
    End Property

    ''' <summary>
    ''' The "LogWriterList" element holds child elements named "LogWriter".
    ''' </summary>
    <ConfigurationCollection(GetType(LogWriterCollection), AddItemName:="LogWriter")>
    <ConfigurationPropertyAttribute("LogWriterList")>
    Public ReadOnly Property LogWriters() As LogWriterCollection
        Get
            Return CType(Me("LogWriterList"), LogWriterCollection)
        End Get
    End Property
End Class

Public Class LogWriterCollection
    Inherits ConfigurationElementCollection

    Protected Overrides Function CreateNewElement() As ConfigurationElement
        Return New LogWriterEntry()
    End Function

    Protected Overrides Function GetElementKey(ByVal element As ConfigurationElement) As Object
        ' Entries are identified by their writer type name.
        Return CType(element, LogWriterEntry).WriterType
    End Function

    Default Public ReadOnly Property Item(ByVal index As Integer) As LogWriterEntry
        Get
            Return CType(Me.BaseGet(index), LogWriterEntry)
        End Get
    End Property

End Class

Public Class LogWriterEntry
    Inherits ConfigurationElement

    ''' <summary>
    ''' LoadSettings accepts "MSMQWriter", "SocketWriter" or "FileWriter". Any other value stops
    ''' writer setup.
    ''' </summary>
    <ConfigurationPropertyAttribute("WriterType", IsRequired:=True)>
    Public Property WriterType() As String
        Get
            Return CStr(Me("WriterType"))
        End Get
        Set
            Me("WriterType") = Value
        End Set
    End Property
End Class
