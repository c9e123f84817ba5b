''' <summary>
''' Values are kept as raw text. They are parsed only when read through the Get methods, so bad text
''' fails there rather than on load.
''' </summary>
Friend NotInheritable Class ConfigDocument
    Public Name As String = "1.0"
    Public Title As String = String.Empty
    Public Owner As String = String.Empty
    Public Description As String = String.Empty
    Friend StartDate As String = String.Empty
    Friend EndDate As String = String.Empty
    Public EffectiveDate As String = String.Empty
    Public Notes As String = String.Empty
    Public Category As String = String.Empty
    Friend PortText As String = String.Empty
    Friend HostName As String = String.Empty
    Public _extras As New Dictionary(Of String, String)

    ''' <summary>
    ''' Returns Nothing both for blank text and for text that does not match the date format.
    ''' </summary>
    Public Function GetStartDate() As Nullable(Of DateTime)
        If StartDate.IsNullOrWhitespace Then
            Return Nothing
        Else
            Return ParseDate(StartDate)
        End If
    End Function

    Public Function GetEndDate() As Nullable(Of DateTime)
        If EndDate.IsNullOrWhitespace Then
            Return Nothing
        Else
            Return ParseDate(EndDate)
        End If
    End Function

    ''' <summary>
    ''' Blank text gives 1 January 2000, while text that fails to parse gives Date.MaxValue, so the
    ''' two cases end up at opposite extremes.
    ''' </summary>
    Public Function GetEffectiveDate() As DateTime
        If Not EffectiveDate.IsNullOrWhitespace Then
            Return ParseDate(EffectiveDate).GetValueOrDefault(Date.MaxValue)
        Else
            Return New DateTime(2000, 1, 1)
        End If
    End Function

    ''' <summary>
    ''' Blank text gives 65535. Non-numeric text throws FormatException from Convert.ToInt32.
    ''' </summary>
    Public Function GetPort() As UInt16
        Dim ret As Integer

        If Not PortText.IsNullOrWhitespace Then
            ret = Convert.ToInt32(PortText)
        Else
            ret = UInt16.MaxValue
        End If

        Return ret
    End Function

    Public Function GetHostNameValue() As String
        Return HostName
    End Function

    Public Sub SetStartDate(ByVal value As String)
        StartDate = value
    End Sub

    Public Sub SetEndDate(ByVal value As String)
        EndDate = value
    End Sub

    Public Sub SetPortText(ByVal value As String)
        PortText = value
    End Sub

    Public Sub SetHostName(ByVal value As String)
        HostName = value
    End Sub

    Public Sub SetEffectiveDate(ByVal value As String)
        EffectiveDate = value
    End Sub

    ''' <summary>
    ''' Always appends a new element and never replaces one. A Nothing root means the document
    ''' element.
    ''' </summary>
    Private Function SetSetting(ByVal elementName As String, _
                                ByVal setting As String, _
                                ByVal doc As Xml.XmlDocument, _
                                ByVal root As Xml.XmlNode) As Xml.XmlNode
        Dim node As Xml.XmlElement

        If root Is Nothing Then
            root = doc.DocumentElement
        End If

        node = doc.CreateElement(elementName)
        node.InnerText = setting

        root.AppendChild(node)

        Return node
    End Function

    Private Function TrySetSetting(ByVal elementName As String, _
                                   ByVal setting As String, _
                                   ByVal doc As Xml.XmlDocument) As Xml.XmlNode
        Return SetSetting(elementName, setting, doc, Nothing)
    End Function

    ''' <summary>
    ''' A missing element makes SelectSingleNode return Nothing, and the resulting exception is
    ''' swallowed. The field then keeps its prior value, such as the "1.0" default of Name.
    ''' </summary>
    Private Shared Sub GetSetting(ByVal doc As Xml.XmlDocument, ByVal key As String, ByRef field As String)
        Try
            field = doc.DocumentElement.SelectSingleNode(key).InnerText
        Catch
        End Try
    End Sub

    Public Function GetExtra(ByVal key As String, ByVal defVal As String) As String
        Dim ret As String = defVal

        ' TryGetValue sets ret to Nothing on a miss, so the default has to be restored.
        If Not _extras.TryGetValue(key, ret) Then
            ret = defVal
        End If

        Return ret
    End Function

    Public Function ToXml() As Xml.XmlDocument
        Dim doc As New Xml.XmlDocument

        ' The template must be loaded first, because every setting is appended to its document
        ' element.
        doc.LoadXml(StringTable.fx(1658661182))

        doc.CreateXmlDeclaration("1.0", String.Empty, String.Empty)

        TrySetSetting(StringTable.fx(1658661136), Name, doc)
        TrySetSetting(StringTable.fx(1658661126), Title, doc)
        TrySetSetting(StringTable.fx(1658661372), Owner, doc)
        TrySetSetting(StringTable.fx(1658661333), Description, doc)
        TrySetSetting(StringTable.fx(1658661318), StartDate, doc)
        TrySetSetting(StringTable.fx(1658661302), EndDate, doc)
        TrySetSetting(StringTable.fx(1658661284), PortText, doc)
        TrySetSetting(StringTable.fx(1658661270), EffectiveDate, doc)
        TrySetSetting(StringTable.fx(1658661251), Category, doc)
        TrySetSetting(StringTable.fx(1658662520), Notes, doc)
        ' Element names here must match the ones FromXml looks up, or the value is silently lost
        ' on reload.
        TrySetSetting(StringConstants.Text09, HostName, doc)

        ' The extras container starts out empty, and each entry becomes a child element named by
        ' its key.
        Dim params As Xml.XmlNode = TrySetSetting(StringTable.fx(1658662484), String.Empty, doc)

        For Each k As KeyValuePair(Of String, String) In Me._extras
            SetSetting(k.Key, k.Value, doc, params)
        Next

        Return doc
    End Function

    Public Shared Function FromXml(ByVal doc As Xml.XmlDocument) As ConfigDocument
        Dim deliverySetting As New ConfigDocument

        GetSetting(doc, StringTable.fx(1658661136), deliverySetting.Name)
        GetSetting(doc, StringTable.fx(1658661126), deliverySetting.Title)
        GetSetting(doc, StringTable.fx(1658661372), deliverySetting.Owner)
        GetSetting(doc, StringTable.fx(1658661333), deliverySetting.Description)
        GetSetting(doc, StringTable.fx(1658661318), deliverySetting.StartDate)
        GetSetting(doc, StringTable.fx(1658661302), deliverySetting.EndDate)
        GetSetting(doc, StringTable.fx(1658661270), deliverySetting.EffectiveDate)
        GetSetting(doc, StringTable.fx(1658661284), deliverySetting.PortText)
        GetSetting(doc, StringTable.fx(1658661251), deliverySetting.Category)
        GetSetting(doc, StringTable.fx(1658662520), deliverySetting.Notes)
        GetSetting(doc, StringConstants.Text09, deliverySetting.HostName)

        deliverySetting._extras.Clear()

        ' A missing extras element leaves the extras empty. A duplicate child name makes Add
        ' throw, which keeps only the entries read before it.
        Try
            For Each param As Xml.XmlNode In doc.DocumentElement.SelectSingleNode(StringTable.fx(1658662484)).ChildNodes
                deliverySetting._extras.Add(param.Name, param.InnerText)
            Next
        Catch ex As Exception
        End Try

        Return deliverySetting
    End Function

    ''' <summary>
    ''' Uses the same format string as ParseDate, so changing one breaks the round trip.
    ''' </summary>
    Public Shared Function FormatDate(ByVal value As DateTime) As String
        Return value.ToString(StringTable.fx(1658659665))
    End Function

    Public Shared Function ParseDate(ByVal value As String) As Nullable(Of DateTime)
        Dim result As DateTime

        ' A Nothing provider means the current culture is used.
        If DateTime.TryParseExact(value.Trim(), StringTable.fx(1658659665), Nothing, Globalization.DateTimeStyles.None, result) Then
            Return result
        Else
            Return Nothing
        End If
    End Function
End Class
