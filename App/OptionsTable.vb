' Holds period entries loaded from a stored procedure, grouped by profile, plus a name per
' exporter id, and answers lookups over them. LoadPeriods refills both tables while holding both
' locks, taken in the order options then names. Each lookup takes only the lock of the table it
' reads.
Imports System.Data.SqlClient

''' <summary>
''' Read-only record of one row; every field is set once in the constructor and only read through
''' getters.
''' </summary>
Public NotInheritable Class PeriodEntry

    Private shared_id_strutture As Integer
    Private shared_id_profilo As Integer
    Private shared_codice_esportatore As Integer
    Private shared_time_opzione As Date
    Private shared_val_opzione As Integer
    Private shared_val_pricing As Decimal
    Private shared_alteredName As String
    Private shared_active As Boolean


    Public Sub New(ByVal id_strutture As Integer, ByVal id_profilo As Integer, ByVal codice_esportatore As Integer, ByVal time_opzione As Date, ByVal val_opzione As Integer, ByVal val_pricing As Decimal, ByVal alteredName As String, ByVal active As Boolean)
        Me.shared_id_strutture = id_strutture
        Me.shared_id_profilo = id_profilo
        Me.shared_codice_esportatore = codice_esportatore
        Me.shared_time_opzione = time_opzione
        Me.shared_val_opzione = val_opzione
        Me.shared_val_pricing = val_pricing
        Me.shared_alteredName = alteredName
        Me.shared_active = active
    End Sub

    Public Function GetId() As Integer
        Return Me.shared_id_strutture
    End Function

    Public Function GetGroupId() As Integer
        Return Me.shared_id_profilo
    End Function

    Public Function GetCategoryId() As Integer
        Return Me.shared_codice_esportatore
    End Function

    Public Function GetStartDate() As Date
        Return Me.shared_time_opzione
    End Function

    Public Function GetSequence() As Integer
        Return Me.shared_val_opzione
    End Function

    Public Function GetAmount() As Decimal
        Return Me.shared_val_pricing
    End Function

    Public Function GetLabel() As String
        Return Me.shared_alteredName
    End Function

    Public Function IsActive() As Boolean
        Return Me.shared_active
    End Function


End Class

''' <summary>
''' Caches the period setup rows; the lookups return data only after LoadPeriods has filled them.
''' </summary>
Public NotInheritable Class PeriodCatalog

    '--------------------tabella codice esportatore------------------------- 
    Private sl_lista_opzioni As New SortedList(Of Integer, List(Of PeriodEntry))
    ''' <summary>
    ''' Exporter id to name, from columns 0 and 6.
    ''' </summary>
    Private sl_lista_eserc As New SortedList(Of Integer, String)


    Public Sub New()

    End Sub

    Public Function LoadPeriods(ByVal conn As SqlConnection) As Integer

        Dim myStoredProcedure As String = "WatchDog_Select_SAMPLER_SETUP"

        Dim profile As Integer = 0
        Dim exporter As Integer = 0
        Dim alteredName As String = String.Empty
        Dim active As Boolean = True

        Dim lps As List(Of PeriodEntry) = Nothing
        Dim sr As PeriodEntry = Nothing

        Dim retval As Integer = 0

        SyncLock sl_lista_opzioni
            SyncLock sl_lista_eserc
                Try


                    ' Both tables are cleared before the query, so a failure returns 1 and leaves
                    ' them empty or partly filled.
                    sl_lista_opzioni.Clear()

                    sl_lista_eserc.Clear()

                    Dim selectCommad As New SqlCommand(myStoredProcedure, conn)
                    selectCommad.CommandType = CommandType.StoredProcedure

                    Using sqlReader As SqlDataReader = selectCommad.ExecuteReader()
                        While sqlReader.Read()
                            profile = sqlReader.GetInt32(1)
                            exporter = sqlReader.GetInt32(0)
                            alteredName = sqlReader.GetString(6)
                            active = sqlReader.GetBoolean(7)

                            ' Add throws on a repeated exporter id, which ends the load at that
                            ' row and makes it return 1.
                            sl_lista_eserc.Add(exporter, alteredName)

                            ' Column 0 becomes the entry's id and column 2 its category id;
                            ' columns 3 to 7 give start date, sequence, amount, name and active
                            ' flag.
                            sr = New PeriodEntry(exporter, profile, sqlReader.GetInt32(2), sqlReader.GetDateTime(3), sqlReader.GetInt32(4), sqlReader.GetDecimal(5), alteredName, active)

                            ' Rows are grouped by column 1 into one list per profile, kept in read
                            ' order.
                            If sl_lista_opzioni.TryGetValue(profile, lps) Then
                                lps.Add(sr)
                            Else
                                lps = New List(Of PeriodEntry)
                                lps.Add(sr)
                                sl_lista_opzioni.Add(profile, lps)
                            End If

                        End While

                        sqlReader.Close()
                    End Using
                Catch
                    retval = 1
                End Try

            End SyncLock
        End SyncLock

        Return retval
    End Function

    ''' <summary>
    ''' Among this profile's entries whose category equals exporter, returns the id of the one with
    ''' the latest start date, or 0 when none match. Of two matches with the same start date the later
    ''' one counts.
    ''' </summary>
    Public Function GetLatestPeriodId(ByVal profile As Integer, ByVal exporter As Integer) As Integer
        Dim opt As Integer = 0
        Dim listaOpzioni As List(Of PeriodEntry) = Nothing

        ' Keyed by start date, so after the loop the last value belongs to the latest date.
        Dim lsip As New SortedList(Of Date, Integer)

        SyncLock sl_lista_opzioni
            If sl_lista_opzioni.TryGetValue(profile, listaOpzioni) Then
                For Each s As PeriodEntry In listaOpzioni

                    If s.GetCategoryId() = exporter Then
                        lsip(s.GetStartDate()) = s.GetId()
                    End If

                Next

                If lsip.Count > 0 Then
                    ' For matching entries with ids 5 and 7 starting at D1 and a later D2, the
                    ' result is 7.
                    opt = lsip.Values(lsip.Count - 1)
                End If

            End If
        End SyncLock

        Return opt
    End Function

    Public Function GetName(ByVal exporter As Integer) As String
        SyncLock sl_lista_eserc
            ' An unknown exporter gives an empty string.
            If sl_lista_eserc.ContainsKey(exporter) Then
                Return sl_lista_eserc(exporter)
            Else : Return String.Empty
            End If
        End SyncLock


    End Function

    Public Function IsPeriodActive(ByVal profile As Integer, ByVal exporter As Integer) As Boolean

        SyncLock sl_lista_opzioni
            If sl_lista_opzioni.ContainsKey(profile) Then
                For Each s As PeriodEntry In sl_lista_opzioni(profile)
                    ' Matches on the entry id (column 0), not on the category id used by
                    ' GetLatestPeriodId; the first match decides.
                    If s.GetId() = exporter Then
                        Return s.IsActive()
                    End If
                Next
            End If
        End SyncLock

        ' An unknown profile or id counts as active.
        Return True

    End Function

    Public Function GetPeriods(ByVal profile As Integer) As List(Of PeriodEntry)
        Dim slo As List(Of PeriodEntry) = Nothing
        SyncLock sl_lista_opzioni
            ' Returns the list held in the catalog itself, or Nothing for an unknown profile;
            ' callers read it outside the lock.
            sl_lista_opzioni.TryGetValue(profile, slo)
        End SyncLock

        Return slo
    End Function


End Class
