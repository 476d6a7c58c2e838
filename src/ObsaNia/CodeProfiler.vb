''' <summary>
''' Times successive checkpoints in running code. Each AddSample call records the current clock time
''' and a caption. ToString turns each pair of neighbouring samples into an elapsed span, grouped by
''' the pair of captions, so repeated pairs (as in a loop) are summed and counted. It reports the
''' spans in the order each pair first appeared, as an average or a total depending on DoAverage,
''' and ends with the caption of the longest one. OutputDebug and OutputMessage send that report to
''' the debug output or a message box, and Reset clears the samples for a new run.
''' </summary>
Public Class CodeProfiler

    ''' <summary>
    ''' One checkpoint: when it was taken and what had just finished.
    ''' </summary>
    Private Structure Sample
        Dim Time As Date
        Dim Caption As String
    End Structure

    ''' <summary>
    ''' Accumulated time for one caption pair; Order is the sample index where the pair first
    ''' occurred and serves as the sort key for the report.
    ''' </summary>
    Private Structure SampleSpan
        Dim Span As TimeSpan
        Dim Count As Integer
        Dim Caption As String
        Dim Order As Integer
    End Structure

    ''' <summary>
    ''' Holds Sample structures in the order added; each read returns a boxed copy.
    ''' </summary>
    Private mSamples As Collections.ArrayList

    ''' <summary>
    ''' When True, spans of a repeated pair are divided by their count; when False, the total is
    ''' reported.
    ''' </summary>
    Public DoAverage As Boolean

    Public Sub New(Optional ByVal ApproximateNumberOfSamples As Integer = 15)
        ' The number is only the initial capacity; the list grows past it.
        mSamples = New Collections.ArrayList(ApproximateNumberOfSamples)
        DoAverage = True
    End Sub

    Public Sub Reset()
        mSamples.Clear()
    End Sub

    Public Sub AddSample(Optional ByVal NameOfProcessCompleted As String = "")
        Dim newSample As Sample
        newSample.Time = Now
        newSample.Caption = NameOfProcessCompleted
        ' An unnamed sample gets its 1-based position, e.g. the third becomes "Sample 3", so
        ' unnamed samples never share a caption and their spans never merge.
        If newSample.Caption = "" Then
            newSample.Caption = "Sample " & (mSamples.Count + 1).ToString
        End If
        mSamples.Add(newSample)
    End Sub

    Public Overrides Function ToString() As String
        ' A span needs two samples.
        If mSamples.Count < 2 Then Return "Not enough samples"

        Dim listSamples As New Collections.Hashtable(Math.Min(mSamples.Count, 30))
        Dim catPrevious As String
        Dim i As Integer
        Dim newSample As Sample = mSamples(0)
        Dim timePrevious As Date = newSample.Time
        catPrevious = newSample.Caption
        Dim SampleCategory As String
        Dim timeLatest As Date
        Dim newSpan As SampleSpan
        For i = 1 To mSamples.Count - 1
            newSample = mSamples(i)
            timeLatest = newSample.Time
            ' Trimmed, lower-cased "previous_current" key: samples Load, Parse, Load, Parse give
            ' load_parse, parse_load, load_parse, so the third span is added to the first.
            SampleCategory = catPrevious.Trim.ToLower & "_" & newSample.Caption.Trim.ToLower
            Dim difference As TimeSpan = timeLatest.Subtract(timePrevious)

            If listSamples.ContainsKey(SampleCategory) Then
                ' SampleSpan is a structure, so the copy taken out is changed, then the old entry
                ' is removed and the copy is re-added below.
                newSpan = CType(listSamples.Item(SampleCategory), SampleSpan)
                newSpan.Span = newSpan.Span.Add(difference)
                newSpan.Count += 1
                listSamples.Remove(SampleCategory)
            Else
                ' newSpan is reused across iterations, so every field except Caption is reset
                ' here; Caption is set after the branch.
                newSpan.Span = difference
                newSpan.Count = 1
                newSpan.Order = i
            End If
            ' The label is the later sample's caption as typed, not the lower-cased key.
            newSpan.Caption = newSample.Caption
            listSamples.Add(SampleCategory, newSpan)
            timePrevious = timeLatest
            catPrevious = newSample.Caption
        Next

        'Now sort list by the original order in which samples were added
        Dim listSorted As New Collections.SortedList(listSamples.Count)
        ' Order values are distinct because each key is first seen at a different index, so
        ' SortedList.Add never meets a duplicate.
        Dim de As Collections.DictionaryEntry
        Dim enumSamples As Collections.IDictionaryEnumerator = listSamples.GetEnumerator
        While enumSamples.MoveNext
            de = enumSamples.Current
            newSpan = CType(de.Value, SampleSpan)
            listSorted.Add(newSpan.Order, de.Value)
        End While

        Dim textResult As String
        Dim longestSpan As TimeSpan
        Dim longestSpanCaption As String
        Dim enumSorted As Collections.IDictionaryEnumerator = listSorted.GetEnumerator
        While enumSorted.MoveNext
            de = enumSorted.Current
            newSpan = CType(de.Value, SampleSpan)
            Dim avgSpan As TimeSpan
            If newSpan.Count > 1 And DoAverage = True Then
                ' E.g. 3 seconds over 2 iterations gives 1.5 seconds.
                avgSpan = TimeSpan.FromSeconds(newSpan.Span.TotalSeconds / newSpan.Count)
            Else
                avgSpan = newSpan.Span
            End If
            ' longestSpan starts at zero, so a zero span is never chosen; if all spans are zero,
            ' the caption stays empty in the last line.
            If avgSpan.CompareTo(longestSpan) > 0 Then
                longestSpan = avgSpan
                longestSpanCaption = newSpan.Caption
            End If
            textResult &= "Time needed for '" & newSpan.Caption & "': " & avgSpan.ToString
            If newSpan.Count > 1 Then
                If DoAverage = True Then
                    textResult &= " (average over " & newSpan.Count.ToString & " iterations)"
                Else
                    textResult &= " (resulting from " & newSpan.Count.ToString & " iterations)"
                End If
            End If
            textResult &= Chr(13) & Chr(10)
        End While
        textResult &= "Lengthiest process: '" & longestSpanCaption & "'"
        Return textResult
    End Function

    Public Sub OutputDebug()
        Diagnostics.Debug.WriteLine("-------------- Code Profiler Results --------------")
        Diagnostics.Debug.WriteLine(ToString)
    End Sub

    Public Sub OutputMessage()
        MessageBox.Show(ToString, "Code Profiler Results", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

End Class
