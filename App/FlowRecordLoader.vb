Imports System.Data.SqlClient

''' <summary>
''' Loads the samples of each sampling interval and splits a time interval
''' into weighted slices that are on or after the start time
''' </summary>
''' <remarks></remarks>
Public NotInheritable Class FlowRecordLoader
    ''' <summary>
    ''' Samples keyed by sampling interval; each list keeps the reader's row order.
    ''' </summary>
    Dim _SamplingIntervals As New SortedList(Of Int32, List(Of SampleRecord))

#Region "init"

    ''' <summary>
    ''' Returns 0 on success and 1 on any error; after an error the lists can be partly filled,
    ''' since they are cleared first.
    ''' </summary>
    Public Function LoadFlows(ByVal connection As SqlConnection) As Int32
        Dim objDataReader As SqlDataReader = Nothing

        Dim sql As String = "Aggregation.lp_Get_Samples" 'stored procedure that retrives all samples

        Dim currentSamplingInterval As Int32 = 0

        Dim sampleList As List(Of SampleRecord) = Nothing

        Try
            _SamplingIntervals.Clear()

            Dim sqlCmd As New SqlCommand(sql, connection)
            sqlCmd.CommandType = CommandType.StoredProcedure

            objDataReader = sqlCmd.ExecuteReader()

            While objDataReader.Read

                ' Column 0 is Int32; column 1 Int64 is converted to UInt64, and a negative value
                ' throws OverflowException, so the method returns 1; column 2 Double is narrowed
                ' to Single.
                currentSamplingInterval = objDataReader.GetInt32(0)

                If _SamplingIntervals.TryGetValue(currentSamplingInterval, sampleList) Then
                    sampleList.Add(New SampleRecord( _
                        currentSamplingInterval, _
                        CType(objDataReader.GetInt64(1), UInt64), _
                        CType(objDataReader.GetDouble(2), Single)))
                Else
                    sampleList = New List(Of SampleRecord)
                    sampleList.Add(New SampleRecord( _
                        currentSamplingInterval, _
                        CType(objDataReader.GetInt64(1), UInt64), _
                        CType(objDataReader.GetDouble(2), Single)))
                    _SamplingIntervals.Add(currentSamplingInterval, sampleList)
                End If
            End While
        Catch
            Return 1
        Finally
            If objDataReader IsNot Nothing Then
                objDataReader.Close()
            End If
        End Try

        Return 0
    End Function

#End Region

#Region "functionality"

    ''' <summary>
    ''' Each slice covers the gap from the previous point to the next sample, weighted by that
    ''' sample. Start 100, duration 60, samples 110 (0.5), 130 (0.8), 200 (0.3) give offsets 10, 20,
    ''' 30 with weights 0.5, 0.8, 0.3, and the offsets sum to the duration.
    ''' </summary>
    Public Function BuildSlices(ByVal samplingInterval As Int32, ByVal startTime As UInt64, ByVal duration As UInt64) _
        As List(Of FlowSlice)
        'container for samples
        Dim listOfSamples As List(Of SampleRecord) = Nothing

        Dim mergedSamples As New SortedList(Of UInt64, Double)
        Dim newSamplesCollection As New SortedList(Of UInt64, Double)

        'ultimately the result of this function is to build the slices collection for the period
        Dim _result As New List(Of FlowSlice)

        'First we need to get the collection of samples for a given time interval
        If _SamplingIntervals.TryGetValue(samplingInterval, listOfSamples) Then

            For Each currentSample As SampleRecord In listOfSamples

                ' For duplicate codes the first sample wins and later ones are skipped.
                If mergedSamples.ContainsKey(currentSample.GetCode()) Then
                    'if there is any overlap reported in input, we ignore it
                    Trace.WriteLine(String.Concat("Overlapping samples detected in input data @timestamp= ", currentSample.GetCode(), _
                                                  " sample duration= ", currentSample.GetWeight(), StringTable.fx(1658666698)))
                    Continue For
                Else
                    mergedSamples.Add(currentSample.GetCode(), CDbl(currentSample.GetWeight()))
                End If
            Next

            'samples that start before the start time are ignored
            For Each sample As KeyValuePair(Of UInt64, Double) In mergedSamples
                ' Inclusive: a sample exactly at startTime gives a slice of offset 0.
                If sample.Key >= startTime Then
                    newSamplesCollection.Add(sample.Key, sample.Value)
                End If
            Next

            'Let's build the fractions representing each sample based on duration
            If newSamplesCollection.Count > 0 Then
                For curSample = 0 To newSamplesCollection.Count - 1
                    ' Keys ascend and startTime only advances to the previous key, so this
                    ' subtraction never underflows.
                    Dim fractionOfSample As UInt64 = newSamplesCollection.Keys(curSample) - startTime

                    ' A gap equal to the remaining duration takes this branch, leaves duration at
                    ' 0 and adds no rest slice.
                    If fractionOfSample <= duration Then
                        Dim slice As New FlowSlice()
                        slice.SetOffset(fractionOfSample)
                        slice.SetWeight(newSamplesCollection.Values(curSample))
                        _result.Add(slice)
                        duration = duration - fractionOfSample
                        startTime = startTime + fractionOfSample
                    Else
                        Dim lastSlice As New FlowSlice()
                        lastSlice.SetOffset(duration)
                        lastSlice.SetWeight(newSamplesCollection.Values(curSample))
                        _result.Add(lastSlice)
                        duration = 0
                        ' done
                        Exit For
                    End If
                Next

                'the rest of the duration gets the full weight
                If duration > 0 Then
                    Dim restSlice As New FlowSlice()
                    restSlice.SetOffset(duration)
                    restSlice.SetWeight(1.0)
                    _result.Add(restSlice)
                End If
            Else
                ' No sample at or after startTime: one slice over the whole duration with weight
                ' 1.0.
                Dim fullSlice As New FlowSlice()
                fullSlice.SetOffset(duration)
                fullSlice.SetWeight(1.0)
                _result.Add(fullSlice)
            End If

        Else
            ' Unknown sampling interval: same single full-weight slice as when no sample
            ' qualifies.
            Dim defaultSlice As New FlowSlice()
            defaultSlice.SetOffset(duration)
            defaultSlice.SetWeight(1.0)
            _result.Add(defaultSlice)
        End If
        Return _result
    End Function

#End Region

End Class
