Imports System.Threading

Public Class SearchSession
	Inherits SearchBase
	
	Public Enum EngineState
		HasResults = 0
		NoResults = 1
		Failed = 2
	End Enum
	
	''' <summary>
	''' The play, preview and download counters are Friend so other code can increment them; here
	''' they are read only by LogSession.
	''' </summary>
	Friend _downloadCount As Integer = 0
	Friend _playCount As Integer = 0
	Friend _previewCount As Integer = 0
	Private _resultCount As Integer = 0
	Private _fullMatchCount As Integer = 0
	Private _nonYouTubeFullMatchCount As Integer = 0
	''' <summary>
	''' _pending counts the engines still running plus one guard that Run holds while it starts
	''' them. The run ends when the count reaches zero.
	''' </summary>
	Private _pending As Integer = 0
	''' <summary>
	''' Records each finished engine's outcome. It is guarded by SyncLock because completions can
	''' arrive concurrently.
	''' </summary>
	Private _states As New Dictionary(Of SearchProvider, EngineState)
	
	Private _query As String
	Private _normalizedQuery As String
	Private _words As String()
	Private _excludedEngines As Type()
	Private _strictMatching As Boolean
	Private _startTime As DateTime
	Private _allDone As EventWaitHandle
	''' <summary>
	''' Incremented on every attempt to add TinySong. Only the call that moves it to 1 may start the
	''' engine, so it runs at most once per session.
	''' </summary>
	Private _tinySongStarted As Integer
	
	Public Overrides Sub LogSession()
		' An unfinished session is released before its stats are logged.
		If Not Me.IsCompleted() Then
			Me.ReleaseResources()
		End If
		Dim failedEngines As String
		SyncLock Me._states
			' Failed engines are logged by their internal names, joined with semicolons.
			failedEngines = String.Join(";", Me._states.Keys.Where(Function(p) Me._states(p) = EngineState.Failed).Select(Function(p) p.InternalName).ToArray())
		End SyncLock
		Bootstrap.LogStat("SearchSession", New Object() {Me.IsCompleted(), (DateTime.UtcNow - Me._startTime).TotalSeconds, Me._words.Length, Me._previewCount, Me._downloadCount, Me._playCount, Me._resultCount, Me._fullMatchCount, Me._query, failedEngines, Me._nonYouTubeFullMatchCount})
	End Sub
	
	Public ReadOnly Property ResultCount() As Integer
		Get
			Return Me._resultCount
		End Get
	End Property
	
	Public ReadOnly Property Summary() As String
		Get
			' Engines with results always appear as a number, while the no-result and failed
			' groups may show engine names.
			Return String.Format(StringResources.StatusSearchSummary(), Me.CountByState(EngineState.HasResults, True), Me.CountByState(EngineState.NoResults, False), Me.CountByState(EngineState.Failed, False))
		End Get
	End Property
	
	Public Function CountByState(ByVal state As EngineState, Optional ByVal countOnly As Boolean = False) As String
		SyncLock Me._states
			Dim matching = Me._states.Where(Function(kv) kv.Value = state)
			' Names are returned only when one or two engines match. Zero, three or more matches,
			' or countOnly, return the count: two failed engines give "A, B", while three give
			' "3".
			If countOnly OrElse matching.Count() = 0 OrElse matching.Count() > 2 Then
				Return CStr(matching.Count())
			End If
			Dim names = matching.Select(Function(kv) kv.Key.DisplayName)
			Return String.Join(", ", names.ToArray())
		End SyncLock
	End Function
	
	Public ReadOnly Property AllFailed() As Boolean
		Get
			' Completion is required. With no recorded engines, the loop never runs and the result
			' is True.
			If Not Me.IsCompleted() Then
				Throw New Exception("Not completed yet")
			End If
			For Each entry As KeyValuePair(Of SearchProvider, EngineState) In Me._states
				If entry.Value <> EngineState.Failed Then
					Return False
				End If
			Next
			Return True
		End Get
	End Property
	
	Public Sub New(ByVal query As String, ByVal strictMatching As Boolean, ParamArray excludedEngines As Type())
		Me._query = query
		Me._normalizedQuery = TextTokenizer.RemoveDiacritics(query)
		' The words are split from the original query, and the diacritic-free copy is passed to
		' the engines separately.
		Me._words = TextTokenizer.SplitWords(Me._query)
		Me.DoWorkAction = AddressOf Me.Run
		Me._excludedEngines = excludedEngines
		Me._strictMatching = strictMatching
		Me._startTime = DateTime.UtcNow
	End Sub
	
	Public Overrides Sub Execute()
		Me.Start()
	End Sub

	Public ReadOnly Property Query() As String
		Get
			Return Me._query
		End Get
	End Property
	
	Private Sub Run()
		Me.RaiseValueChanged(Nothing)
		Me._allDone = New EventWaitHandle(False, EventResetMode.AutoReset)
		Dim started As Integer = 0
		' Held as pending while the engines start, so one that finishes first cannot end the run.
		Interlocked.Increment(Me._pending)
		For Each engineType As Type In Bootstrap.EngineTypes
			If Me._excludedEngines.Any(Function(t) engineType.Equals(t)) Then
				Continue For
			End If
			' Each engine type must carry an EngineAttribute, because indexing the first match
			' throws otherwise.
			Dim attribute As EngineAttribute = DirectCast(engineType.GetCustomAttributes(GetType(EngineAttribute), False)(0), EngineAttribute)
			' TinySong is left out of this first round and may be started later from
			' OnProviderCompleted as a fallback.
			If Bootstrap.IsEngineEnabled(attribute.EngineId) AndAlso Not Bootstrap.Settings.ContainsInstantFix(attribute.EngineId) AndAlso Not engineType.Equals(GetType(TinySongSearch)) Then
				started += 1
				Me.StartEngine(engineType)
			End If
		Next
		' Releases the guard. If engines are still pending, Run waits for the last completion to
		' signal _allDone. If none were started, the count drops to zero and Run returns at once.
		If Interlocked.Decrement(Me._pending) > 0 AndAlso started > 0 Then
			Me._allDone.WaitOne()
		End If
	End Sub
	
	Private Sub StartEngine(ByVal engineType As Type)
		Interlocked.Increment(Me._pending)
		Dim provider As SearchProvider = SearchProvider.Create(engineType, Me.Query, Me._normalizedQuery, Me._words, Me._strictMatching)
		AddHandler provider.Completed, AddressOf Me.OnProviderCompleted
		provider.StartWithContext(Me.GetContext())
	End Sub
	
	Private Sub OnProviderCompleted(ByVal provider As SearchProvider)
		Dim remaining As Integer
		Dim state As EngineState
		Dim results As LibraryCollection
		Dim fullMatchCount As Integer
		If provider.HasError() Then
			state = EngineState.Failed
		Else
			results = provider.Results
			' A provider that errored counts as Failed and contributes no results.
			state = If(results.Count <> 0, EngineState.HasResults, EngineState.NoResults)
			' Once the session itself has failed, outcomes are still recorded in _states, but
			' results are neither counted nor raised.
			If Not Me.IsFailed() Then
				Interlocked.Add(Me._resultCount, results.Count)
				fullMatchCount = results.Items.Where(Function(r As SearchResult) r.MatchesAllQueryWords).Count()
				Interlocked.Add(Me._fullMatchCount, fullMatchCount)
				' YouTube matches are left out of the tally that decides whether TinySong is
				' needed.
				If Not TypeOf provider Is YouTubeSearch Then
					Interlocked.Add(Me._nonYouTubeFullMatchCount, fullMatchCount)
				End If
				Me.RaiseValueChanged(results)
			End If
		End If
		Dim attribute As EngineAttribute
		SyncLock Me._states
			Me._states.Add(provider, state)
		End SyncLock
		remaining = Interlocked.Decrement(Me._pending)
		If Not Me.IsFailed() Then
			Me.RaiseValueChanged(Nothing)
		End If
		' Fallback: TinySong is added when at most two pending entries remain and fewer than 8
		' non-YouTube full matches exist. For example, one engine plus the guard counts as two.
		' StartEngine increments _pending before the zero check below, which keeps the run open.
		If Not Me.IsFailed() AndAlso Me._pending <= 2 AndAlso Me._nonYouTubeFullMatchCount < 8 Then
			attribute = DirectCast(GetType(TinySongSearch).GetCustomAttributes(GetType(EngineAttribute), False)(0), EngineAttribute)
			If Interlocked.Increment(Me._tinySongStarted) = 1 AndAlso Bootstrap.IsEngineEnabled(attribute.EngineId) AndAlso Not Bootstrap.Settings.ContainsInstantFix(attribute.EngineId) Then
				Me.StartEngine(GetType(TinySongSearch))
			End If
		End If
		' The completion that brings _pending to zero, after the guard is released, wakes Run.
		If Me._pending = 0 Then
			Me._allDone.Set()
		End If
	End Sub
End Class
