' Converts objects to and from strings: XML text via XmlSerializer and Base64 text via
' BinaryFormatter. The XML pair builds its serializer through CreateSerializer, so members typed
' as interfaces or configuration elements are left out and concrete subclasses are known. Each
' method catches its own conversion errors and returns an empty string or Nothing instead.
Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Text

Public NotInheritable Class Utilities
    ''' <summary>
    ''' The private constructor keeps this shared-only class from being instantiated.
    ''' </summary>
    Private Sub New()

    End Sub

    ''' <summary>
    ''' Serializes by the value's runtime type rather than T; Nothing throws ArgumentException,
    ''' while a serializer failure returns an empty string.
    ''' </summary>
    Public Shared Function XmlSerializeObject(Of T)(ByVal value As T) As String
        If value IsNot Nothing Then
            Try
                ' Create an XmlSerializer for the object type
                Using o As New MemoryStream()
                    Dim x As XmlSerializer = CreateSerializer(value.GetType())
                    x.Serialize(o, value)

                    Return Encoding.UTF8.GetString(o.ToArray())
                End Using
            Catch ex As Exception
                Return String.Empty
            End Try
        End If

        Throw New ArgumentException("Invalid object, cannot serialize")
    End Function

    ''' <summary>
    ''' Nothing throws ArgumentException; malformed XML or a type mismatch returns Nothing, which
    ''' becomes the default value when T is a value type.
    ''' </summary>
    Public Shared Function XmlDeserializeObject(Of T)(ByVal value As String) As T
        If value IsNot Nothing Then
            Try
                Using i As New MemoryStream(Encoding.UTF8.GetBytes(value))
                    Dim x As XmlSerializer = CreateSerializer(GetType(T))
                    Dim readerSettings As New XmlReaderSettings()
                    ' DTDs are refused and no resolver is set, so the reader does not fetch
                    ' external resources referenced by the input.
                    readerSettings.DtdProcessing = DtdProcessing.Prohibit
                    readerSettings.XmlResolver = Nothing
                    Using reader As XmlReader = XmlReader.Create(i, readerSettings)
                        Return CType(x.Deserialize(reader), T)
                    End Using
                End Using
            Catch ex As Exception
                Return Nothing
            End Try
        End If

        Throw New ArgumentException("Invalid object, cannot serialize")
    End Function

    ''' <summary>
    ''' A serializer that leaves out members typed as interfaces (or lists of them) and configuration
    ''' sections, and knows the concrete classes of an abstract item type such as Pos.
    ''' </summary>
    Private Shared Function CreateSerializer(ByVal serializedType As Type) As XmlSerializer
        ' For a generic type, the first type argument drives the search: List(Of POSRoute) gives
        ' POSRoute, and its concrete subclasses in the same assembly become extra types.
        Dim itemType As Type = If(serializedType.IsGenericType, serializedType.GetGenericArguments()(0), serializedType)
        Dim extraTypes = itemType.Assembly.GetTypes().Where(Function(t) itemType.IsAssignableFrom(t) AndAlso t IsNot itemType AndAlso Not t.IsAbstract AndAlso Not t.IsInterface).ToArray()
        Dim ignoredMembers As New XmlAttributeOverrides()
        ' Base classes too, so a single SocketPOS or TextPOS leaves out what it inherits from Pos.
        Dim typesAndBases As New List(Of Type)
        For Each t In extraTypes.Concat({serializedType, itemType})
            Dim baseType As Type = t
            Do While baseType IsNot Nothing AndAlso baseType IsNot GetType(Object)
                typesAndBases.Add(baseType)
                baseType = baseType.BaseType
            Loop
        Next
        For Each t In typesAndBases.Distinct()
            For Each p In t.GetProperties(Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.DeclaredOnly)
                ' List members are judged by their item type, so a List(Of IPOSRoute) property is
                ' ignored just like an IPOSRoute one.
                Dim memberType As Type = If(p.PropertyType.IsGenericType, p.PropertyType.GetGenericArguments()(0), p.PropertyType)
                If memberType.IsInterface OrElse GetType(System.Configuration.ConfigurationElement).IsAssignableFrom(memberType) Then
                    ignoredMembers.Add(t, p.Name, New XmlAttributes() With {.XmlIgnore = True})
                End If
            Next
        Next
        Return New XmlSerializer(serializedType, ignoredMembers, extraTypes, Nothing, Nothing)
    End Function

    ''' <summary>
    ''' Returns the formatter's bytes as Base64; the object graph must be serializable, and any
    ''' failure is written to the console and yields an empty string.
    ''' </summary>
    Public Shared Function BinarySerializeObject(obj As Object) As String
        Dim binaryFormatter As New BinaryFormatter()

        Try
            Using ms As New MemoryStream()
                binaryFormatter.Serialize(ms, obj)
                Return Convert.ToBase64String(ms.ToArray())
            End Using
        Catch e As Exception
            Console.WriteLine("Failed to serialize. Reason: " + e.Message)
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Expects Base64 from BinarySerializeObject; invalid Base64 or stream contents are written to
    ''' the console and yield Nothing.
    ''' </summary>
    Public Shared Function BinaryDeserializeObject(value As String) As Object
        Dim binaryFormatter As New BinaryFormatter()

        Try
            Using ms As New MemoryStream(Convert.FromBase64String(value))
                Return binaryFormatter.Deserialize(ms)
            End Using
        Catch e As Exception
            Console.WriteLine("Failed to deserialize. Reason: " + e.Message)
            Return Nothing
        End Try
    End Function
End Class
