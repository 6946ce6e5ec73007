' Loads named numeric constants from an embedded XML resource once, when the object is
' constructed, and answers Lookup calls from the resulting dictionary. Nothing else adds to the
' dictionary. If no resource matches or loading fails, the dictionary stays empty or partly filled
' and Lookup reports misses.
Imports System.Collections.Generic
Imports System.Reflection
Imports System.Xml

Public Class SalConstantsLookUp

    ''' <summary>
    ''' Keys match case-sensitively under the default string comparer.
    ''' </summary>
    Private _RetrieveConstantValue As New Dictionary(Of String, Long)


    Public Sub New()
        GenerateConstantDictionary()
    End Sub

    ''' <summary>
    ''' On a miss val keeps whatever the caller passed in; a Nothing constName makes ContainsKey
    ''' throw.
    ''' </summary>
    Public Function Lookup(ByVal constName As String, ByRef val As Long) As Boolean
        If _RetrieveConstantValue IsNot Nothing Then
            If _RetrieveConstantValue.ContainsKey(constName) Then
                val = _RetrieveConstantValue.Item(constName)
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function
    Private Function GenerateConstantDictionary() As Boolean
        Dim ConstantFound As Boolean
        Try
            Dim resourceNames() As String = System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceNames()
            Dim name As String = String.Empty
            For Each item As String In resourceNames
                name = item
                If name.Contains("SalConstants.xml") Then
                    ConstantFound = True
                    Exit For
                End If
            Next
            If ConstantFound = True Then

                Dim doc As XmlDocument = New XmlDocument
                Using streamResource As IO.Stream = System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream(name)
                    doc.Load(streamResource)
                End Using


                Dim NodeList As XmlNodeList = doc.SelectNodes("/Constants/Constants")
                Dim node As XmlNode
                For Each node In NodeList
                    Dim ConstantName As String
                    ' The first three child nodes are read by position as name, type and value, so
                    ' their order in the XML matters.
                    ConstantName = node.ChildNodes.Item(0).InnerText
                    Dim ConstantValueType As String
                    ConstantValueType = node.ChildNodes.Item(1).InnerText
                    Dim ValueofConstant As String
                    ValueofConstant = node.ChildNodes.Item(2).InnerText
                    ' The value string is converted to Long on Add; a non-numeric value or a
                    ' repeated name throws, the empty Catch ends loading, and constants already
                    ' added stay.
                    _RetrieveConstantValue.Add(ConstantName, ValueofConstant)
                Next
                Return True
            Else
                Return False
            End If
        Catch
        End Try

    End Function

End Class
