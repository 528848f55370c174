' Gives settings classes value equality by reflection: for each public property name found on both
' objects, string values must match ignoring case and other values must be equal by Visual Basic's
' = operator. Properties present on only one side are skipped, so objects of different types can
' compare equal, and Nothing never does.
Imports System.Reflection
Imports PaymentManagerContracts

Public Class BaseSettings
    Public Overrides Function Equals(obj As Object) As Boolean
        If obj Is Nothing Then Return False
        Dim properties = Me.GetType().GetProperties()
        Dim otherProperties = obj.GetType().GetProperties()

        For i As Integer = 0 To otherProperties.Length - 1
            For j As Integer = 0 To properties.Length - 1
                If otherProperties(i).Name = properties(j).Name Then
                    If TypeOf otherProperties(i).GetValue(obj, Nothing) Is String Then
                        If Not otherProperties(i).GetValue(obj, Nothing).ToString().ToLowerInvariant() = CStr(properties(j).GetValue(Me, Nothing))?.ToLowerInvariant() Then
                            Return False
                        End If
                    ElseIf Not otherProperties(i).GetValue(obj, Nothing) = properties(j).GetValue(Me, Nothing) Then
                        Return False
                    End If
                End If
            Next
        Next

        Return True
    End Function
End Class
