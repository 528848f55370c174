Imports System.Configuration

''' <summary>
''' LogManager.LoadSettings reads this as the "Filters" section of the "LogWriterConfig" group. Its
''' patterns let entries below the log level through.
''' </summary>
Public Class FilterSection
    Inherits ConfigurationSection

    ''' <summary>
    ''' The "FilterList" element holds child elements named "Filter".
    ''' </summary>
    <ConfigurationCollection(GetType(FilterCollection), AddItemName:="Filter")>
    <ConfigurationPropertyAttribute("FilterList")>
    Public ReadOnly Property Filters() As FilterCollection
        Get
            Return CType(Me("FilterList"), FilterCollection)
        End Get
    End Property
End Class

Public Class FilterCollection
    Inherits ConfigurationElementCollection

    Default Public ReadOnly Property Item(ByVal index As Integer) As Filter
        Get
            Return CType(Me.BaseGet(index), Filter)
        End Get
    End Property

    Protected Overrides Function CreateNewElement() As ConfigurationElement
        Return New Filter()
    End Function

    Protected Overrides Function GetElementKey(ByVal element As ConfigurationElement) As Object
        ' Elements are identified by their pattern text.
        Return CType(element, Filter).Regex
    End Function

End Class

Public Class Filter
    Inherits ConfigurationElement

    ''' <summary>
    ''' A required attribute, so a Filter element without it fails when the configuration loads.
    ''' </summary>
    <ConfigurationPropertyAttribute("RegEx", IsRequired:=True)>
    Public Property Regex() As String
        Get
            Return CStr(Me("RegEx"))
        End Get
        Set
            Me("RegEx") = Value
        End Set
    End Property
End Class
