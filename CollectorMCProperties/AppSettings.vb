Imports System.Xml
Imports QuataRo.Shared.Components.StringExtensions

''' <summary>
''' Paramètres de l'application, sauvés et relus sous forme de document Xml.
''' </summary>
Friend NotInheritable Class AppSettings

    ''' <summary>
    ''' Nom de l'application
    ''' </summary>
    Public ApplicationName As String = ResourceStrings.GetString(1691006051)

    ''' <summary>
    ''' Version
    ''' </summary>
    Public Version As String = String.Empty

    ''' <summary>
    ''' Auteur
    ''' </summary>
    Public Author As String = String.Empty

    ''' <summary>
    ''' Description
    ''' </summary>
    Public Description As String = String.Empty

    ''' <summary>
    ''' Date de début sous forme de chaîne
    ''' </summary>
    Friend StartDate As String = String.Empty

    ''' <summary>
    ''' Date de fin sous forme de chaîne
    ''' </summary>
    Friend EndDate As String = String.Empty

    ''' <summary>
    ''' Date de base sous forme de chaîne
    ''' </summary>
    Public BaseDate As String = String.Empty

    ''' <summary>
    ''' Commentaire
    ''' </summary>
    Public Comment As String = String.Empty

    ''' <summary>
    ''' Etiquette
    ''' </summary>
    Public Tag As String = String.Empty

    ''' <summary>
    ''' Port sous forme de chaîne
    ''' </summary>
    Friend Port As String = String.Empty

    ''' <summary>
    ''' Hôte
    ''' </summary>
    Friend Host As String = String.Empty

    ''' <summary>
    ''' Valeurs supplémentaires.
    ''' </summary>
    Public ExtraValues As Dictionary(Of String, String)

    ''' <summary>
    ''' Constructeur par défaut.
    ''' </summary>
    Public Sub New()
        ' Created here so GetExtraValue, ToXml and FromXml never meet a Nothing dictionary while
        ' the field is not reassigned.
        Me.ExtraValues = New Dictionary(Of String, String)
    End Sub

    ''' <summary>
    ''' Retourne la date de début.
    ''' </summary>
    ''' <returns>La date de début, ou rien si elle n'est pas renseignée.</returns>
    Public Function GetStartDate() As Nullable(Of Date)
        ' A blank string means "not set". An unparseable string also gives Nothing, through
        ' ParseDate.
        If Me.StartDate.IsNullOrWhitespace Then
            Return Nothing
        End If

        Return ParseDate(Me.StartDate)
    End Function

    ''' <summary>
    ''' Retourne la date de fin.
    ''' </summary>
    ''' <returns>La date de fin, ou rien si elle n'est pas renseignée.</returns>
    Public Function GetEndDate() As Nullable(Of Date)
        If Me.EndDate.IsNullOrWhitespace Then
            Return Nothing
        End If

        Return ParseDate(Me.EndDate)
    End Function

    ''' <summary>
    ''' Retourne la date de base.
    ''' </summary>
    ''' <returns>La date de base, ou le 01/01/2000 si elle n'est pas renseignée.</returns>
    Public Function GetBaseDate() As Date
        If Not Me.BaseDate.IsNullOrWhitespace Then
            ' A base date that is set but cannot be parsed gives Date.MaxValue, not the 01/01/2000
            ' default.
            Return ParseDate(Me.BaseDate).GetValueOrDefault(Date.MaxValue)
        End If

        ' Used only when BaseDate is blank.
        Return New Date(2000, 1, 1)
    End Function

    ''' <summary>
    ''' Retourne le port.
    ''' </summary>
    ''' <returns>Le port, ou la valeur maximale s'il n'est pas renseigné.</returns>
    Public Function GetPort() As UShort
        Dim portNumber As Integer

        If Me.Port.IsNullOrWhitespace Then
            ' 65535 stands for "not set", so callers cannot tell it apart from an explicit port
            ' 65535.
            Return UShort.MaxValue
        End If

        ' Throws FormatException for non-numeric text, such as "http".
        portNumber = Convert.ToInt32(Me.Port)

        ' CUShort throws OverflowException outside 0 to 65535; for example, "70000" fails here,
        ' not when the port is stored.
        Return CUShort(portNumber)
    End Function

    ''' <summary>
    ''' Retourne l'hôte.
    ''' </summary>
    ''' <returns>L'hôte</returns>
    Public Function GetHost() As String
        Return Me.Host
    End Function

    ''' <summary>
    ''' Setter du champ StartDate
    ''' </summary>
    ''' <param name="value">La date de début</param>
    Public Sub SetStartDate(ByVal value As String)
        Me.StartDate = value
    End Sub

    ''' <summary>
    ''' Setter du champ EndDate
    ''' </summary>
    ''' <param name="value">La date de fin</param>
    Public Sub SetEndDate(ByVal value As String)
        Me.EndDate = value
    End Sub

    ''' <summary>
    ''' Setter du champ Port
    ''' </summary>
    ''' <param name="value">Le port</param>
    Public Sub SetPort(ByVal value As String)
        Me.Port = value
    End Sub

    ''' <summary>
    ''' Setter du champ Host
    ''' </summary>
    ''' <param name="value">L'hôte</param>
    Public Sub SetHost(ByVal value As String)
        Me.Host = value
    End Sub

    ''' <summary>
    ''' Setter du champ BaseDate
    ''' </summary>
    ''' <param name="value">La date de base</param>
    Public Sub SetBaseDate(ByVal value As String)
        Me.BaseDate = value
    End Sub

    ''' <summary>
    ''' Créer les noeuds d'un document Xml.
    ''' </summary>
    ''' <param name="element">L'élément associé au node.</param>
    ''' <param name="value">La valeur du node dans l'élément spécifié.</param>
    ''' <param name="doc">Le document à créer</param>
    ''' <param name="parentNode">Le noeud parent</param>
    ''' <returns>L'élément créé.</returns>
    Private Function CreateXmlNode(ByVal element As String, ByVal value As String, ByVal doc As XmlDocument, ByVal parentNode As XmlNode) As XmlNode
        If parentNode Is Nothing Then
            ' With no parent given, the node goes directly under the root element.
            parentNode = doc.DocumentElement
        End If

        Dim node As XmlElement = doc.CreateElement(element)

        node.InnerText = value
        parentNode.AppendChild(node)

        Return node
    End Function

    ''' <summary>
    ''' Créer un noeud sous la racine d'un document Xml.
    ''' </summary>
    ''' <param name="element">Le nom d'élément</param>
    ''' <param name="value">La valeur de l'élement</param>
    ''' <param name="doc">Le document</param>
    ''' <returns>Le noeud Xml créé</returns>
    Private Function CreateXmlSubNode(ByVal element As String, ByVal value As String, ByVal doc As XmlDocument) As XmlNode
        Return Me.CreateXmlNode(element, value, doc, Nothing)
    End Function

    ''' <summary>
    ''' Getter d'une valeur dans un node
    ''' </summary>
    ''' <param name="doc">Le document Xml contenant le node</param>
    ''' <param name="element">Le nom de l'element du node</param>
    ''' <param name="value">La valeur à remplir</param>
    Private Shared Sub GetValueInNode(ByVal doc As XmlDocument, ByVal element As String, ByRef value As String)
        Try
            ' SelectSingleNode returns Nothing when the element is absent, and the resulting
            ' exception is swallowed, so a missing element leaves the field at the value it
            ' already had.
            value = doc.DocumentElement.SelectSingleNode(element).InnerText
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Retourne une valeur supplémentaire.
    ''' </summary>
    ''' <param name="key">La clef de la valeur recherchée.</param>
    ''' <param name="defaultValue">La valeur par défaut.</param>
    ''' <returns>La valeur de la clef trouvée.</returns>
    Public Function GetExtraValue(ByVal key As String, ByVal defaultValue As String) As String
        Dim result As String = defaultValue

        ' TryGetValue sets result to Nothing when the key is absent, so the default has to be
        ' assigned again.
        If Not Me.ExtraValues.TryGetValue(key, result) Then
            result = defaultValue
        End If

        Return result
    End Function

    ''' <summary>
    ''' Convertit ces paramètres en un Xml document afin de les sauver.
    ''' </summary>
    ''' <returns>Ce document.</returns>
    Public Function ToXml() As XmlDocument
        Dim doc As New XmlDocument

        ' Every node is appended under the root element of this loaded document, so the resource
        ' must hold a document with a root element.
        doc.LoadXml(ResourceStrings.GetString(1691006057))
        doc.CreateXmlDeclaration(ResourceStrings.GetString(1691006051), String.Empty, String.Empty)

        Dim node As XmlNode

        ' FromXml reads with the same resource keys; any change to an element name here must be
        ' made there too. Write order does not matter because lookup is by name.
        Call Me.CreateXmlSubNode(ResourceStrings.GetString(1690999587), Me.ApplicationName, doc)
        Call Me.CreateXmlSubNode(ResourceStrings.GetString(1691006031), Me.Version, doc)
        Call Me.CreateXmlSubNode(ResourceStrings.GetString(1691006041), Me.Author, doc)
        Call Me.CreateXmlSubNode(ResourceStrings.GetString(1691006014), Me.Description, doc)
        Call Me.CreateXmlSubNode(ResourceStrings.GetString(1691005967), Me.StartDate, doc)
        Call Me.CreateXmlSubNode(ResourceStrings.GetString(1691005983), Me.EndDate, doc)
        Call Me.CreateXmlSubNode(ResourceStrings.GetString(1691006177), Me.Port, doc)
        Call Me.CreateXmlSubNode(ResourceStrings.GetString(1691006207), Me.BaseDate, doc)
        Call Me.CreateXmlSubNode(ResourceStrings.GetString(1691006152), Me.Tag, doc)
        Call Me.CreateXmlSubNode(ResourceStrings.GetString(1691006117), Me.Comment, doc)
        Call Me.CreateXmlSubNode(StringConstants.Text09, Me.Host, doc)

        ' Created empty so that each extra pair becomes one of its child elements.
        node = Me.CreateXmlSubNode(ResourceStrings.GetString(1691006129), String.Empty, doc)

        Dim pair As KeyValuePair(Of String, String)

        For Each pair In Me.ExtraValues
            ' Keys become element names, so each key must be a valid XML name or CreateElement
            ' throws.
            Call Me.CreateXmlNode(pair.Key, pair.Value, doc, node)
        Next

        Return doc
    End Function

    ''' <summary>
    ''' Créer des paramètres à partir d'un document Xml.
    ''' </summary>
    ''' <param name="doc">Le document Xml.</param>
    ''' <returns>Les paramètres créés</returns>
    Public Shared Function FromXml(ByVal doc As XmlDocument) As AppSettings
        Dim settings As New AppSettings

        Call AppSettings.GetValueInNode(doc, ResourceStrings.GetString(1690999587), settings.ApplicationName)
        Call AppSettings.GetValueInNode(doc, ResourceStrings.GetString(1691006031), settings.Version)
        Call AppSettings.GetValueInNode(doc, ResourceStrings.GetString(1691006041), settings.Author)
        Call AppSettings.GetValueInNode(doc, ResourceStrings.GetString(1691006014), settings.Description)
        Call AppSettings.GetValueInNode(doc, ResourceStrings.GetString(1691005967), settings.StartDate)
        Call AppSettings.GetValueInNode(doc, ResourceStrings.GetString(1691005983), settings.EndDate)
        Call AppSettings.GetValueInNode(doc, ResourceStrings.GetString(1691006207), settings.BaseDate)
        Call AppSettings.GetValueInNode(doc, ResourceStrings.GetString(1691006177), settings.Port)
        Call AppSettings.GetValueInNode(doc, ResourceStrings.GetString(1691006152), settings.Tag)
        Call AppSettings.GetValueInNode(doc, ResourceStrings.GetString(1691006117), settings.Comment)
        Call AppSettings.GetValueInNode(doc, StringConstants.Text09, settings.Host)

        ' Extras are rebuilt only from the document, so nothing from the constructor is carried
        ' over.
        settings.ExtraValues.Clear()

        Try
            ' If the extras container is missing, the exception is swallowed and ExtraValues stays
            ' empty.
            For Each node As XmlNode In doc.DocumentElement.SelectSingleNode(ResourceStrings.GetString(1691006129)).ChildNodes
                ' A repeated child name makes Add throw; the loop then stops, keeping only the
                ' entries read before it.
                settings.ExtraValues.Add(node.Name, node.InnerText)
            Next

        Catch
        End Try

        Return settings
    End Function

    ''' <summary>
    ''' Convertir une date en chaîne de caractère au format des paramètres.
    ''' </summary>
    ''' <param name="date">La date à convertir</param>
    ''' <returns>La chaîne de caractère formatée</returns>
    Public Shared Function FormatDate(ByVal [date] As Date) As String
        ' Uses the same format string as ParseDate, so a formatted date parses back to the same
        ' value.
        Return [date].ToString(ResourceStrings.GetString(1691006094))
    End Function

    ''' <summary>
    ''' Convertir une chaîne de caractère au format des paramètres vers une date.
    ''' </summary>
    ''' <param name="value">La chaîne de caractère à convertir</param>
    ''' <returns>La date parsée, ou rien si elle n'est pas valide</returns>
    Public Shared Function ParseDate(ByVal value As String) As Nullable(Of Date)
        Dim parsedDate As Date

        ' A Nothing provider means the current culture is used, as in FormatDate, so a string
        ' written under one culture may not parse under another. The Trim call means value must
        ' not be Nothing; the Get methods check for blank strings first.
        If Date.TryParseExact(value.Trim(), ResourceStrings.GetString(1691006094), Nothing, Globalization.DateTimeStyles.None, parsedDate) Then
            Return parsedDate
        End If

        Return Nothing
    End Function
End Class
