#Region " Imports "

Imports System
Imports System.Text
Imports System.Threading
Imports System.Xml.Serialization
Imports System.ComponentModel
Imports System.Globalization
Imports System.Runtime.InteropServices
Imports System.Runtime.Remoting.Messaging
Imports Dranoto.TMServer.Privacy
Imports Dranoto.TMServer.Base
Imports Dranoto.TMServer.Base.Utility
Imports Zendaren.Components
Imports Zendaren.Components.Tracing

#End Region

''' <summary>
''' This is COM-visible with events exposed through ITMServerEnablerEvents. Each synchronous
''' call targets one proxy by key, and each Begin call fans out to every configured proxy and
''' reports through the completion events.
''' </summary>
<ClassInterface(ClassInterfaceType.None), _
		ComSourceInterfaces(GetType(ITMServerEnablerEvents)), _
		Guid("B19B2F0B-FD66-44ca-AD99-CD5FAD396372"), _
		ProgId("TMSE.TMServerEnabler"), _
		ComVisible(True)> _
Public Class TMServerEnabler
		Implements ITMServerEnabler, IDisposable

#Region " WebService References "

#End Region

#Region " Public Methods "

	' *********************************************************************************************************************************
	' Summary:	Performs a memory insertion.
	' 
	'
	' *********************************************************************************************************************************
	Public Function AddTranslationPair(ByVal ProxyId As String, _
			ByVal TranslationPair As TranslationPair) As MemoryResult Implements ITMServerEnabler.AddTranslationPair
		' The synchronous methods return Nothing when no proxy is found for ProxyId, so
		' callers must check the result.
		Dim NewResult As MemoryResult = Nothing

		' Create a new web service client object.

		Dim Proxy As IClientProxy = m_Proxies.Item(ProxyId)

		' Try to add the translation pair.

		If Proxy Is Nothing = False Then
			' Post the request to the web service.

			NewResult = Proxy.AddTranslationPair(TranslationPair)
		End If

		Return NewResult
	End Function

	' *********************************************************************************************************************************
	' Summary:	Performs a batch memory insertion.
	' 
	'
	' *********************************************************************************************************************************
	Public Function AddTranslationPairs(ByVal ProxyId As String, _
			ByVal Pairs As ProjectTranslationPairs) As AddPairsResult Implements ITMServerEnabler.AddTranslationPairs
		Dim NewResult As AddPairsResult = Nothing

		' Create a new web service client object.

		Dim Proxy As IClientProxy = m_Proxies.Item(ProxyId)

		' Try to add the translation pairs.

		If Proxy Is Nothing = False Then
			' The trace is written before the call, so a call that hangs or throws still
			' leaves a record of which proxy was used.
			Tracing.Instance.Trace(Tracing.ts.TraceVerbose, "About to call Proxy " & Proxy.Id & " for AddTranslationPairs call.")

			' Post the request to the web service.

			NewResult = Proxy.AddTranslationPairs(Pairs)
		End If

		Return NewResult
	End Function

	' *********************************************************************************************************************************
	' Summary:	Retrieves the scoring values from the selected proxy.
	' 
	'
	' *********************************************************************************************************************************
	Public Function GetScoringValues(ByVal ProxyId As String) As ScoringValues Implements ITMServerEnabler.GetScoringValues
		' Nothing is returned when no proxy is found for ProxyId.
		Dim NewScoringValues As ScoringValues = Nothing
		Dim Proxy As IClientProxy = m_Proxies.Item(ProxyId)

		If Proxy Is Nothing = False Then
			' Post a request to the Web Service to retrieve this information

			NewScoringValues = Proxy.GetScoringValues()
		End If


		Return NewScoringValues
	End Function

	' *********************************************************************************************************************************
	' Summary:	Performs a memory lookup.

	' 
	'
	' *********************************************************************************************************************************
	Public Function Lookup(ByVal ProxyId As String, _
			ByVal LookupInfo As LookupInfo) As LookupResult Implements ITMServerEnabler.Lookup
		Dim NewResult As LookupResult = Nothing

		' Create a new web service client object.

		Dim Proxy As IClientProxy = m_Proxies.Item(ProxyId)

		' Try to perform the lookup.

		If Proxy Is Nothing = False Then
			' Post the request to the web service.

			NewResult = Proxy.Lookup(LookupInfo)
		End If

		Return NewResult
	End Function

	' *********************************************************************************************************************************
	' Summary:	Performs a memory lookup.
	' 
	'
	' *********************************************************************************************************************************
	Public Function Scan(ByVal ProxyId As String, _
			ByVal ScanInfo As ScanInfo) As ScanResult Implements ITMServerEnabler.Scan
		Dim NewResult As ScanResult = Nothing

		' Create a new web service client object.

		Dim Proxy As IClientProxy = m_Proxies.Item(ProxyId)

		' Try to perform the scan.

		If Proxy Is Nothing = False Then
			' Post the request to the web service.

			NewResult = Proxy.Scan(ScanInfo)
		End If

		Return NewResult
	End Function

	' *********************************************************************************************************************************
	' Summary:	Performs a sentence deletion.
	' 
	'
	' *********************************************************************************************************************************
	Public Function DeleteSentence(ByVal ProxyId As String, _
			ByVal Sentence As SentenceInfo) As MemoryResult Implements ITMServerEnabler.DeleteSentence
		Dim NewResult As MemoryResult = Nothing

		' Create a new web service client object.

		Dim Proxy As IClientProxy = m_Proxies.Item(ProxyId)

		' Try to delete the sentence.

		If Proxy Is Nothing = False Then
			' Post the request to the web service.

			NewResult = Proxy.DeleteSentence(Sentence)
		End If

		Return NewResult
	End Function

	' *********************************************************************************************************************************
	' Summary:	Performs a sentence update.
	' 
	'
	' *********************************************************************************************************************************
	Public Function UpdateSentence(ByVal ProxyId As String, _
			ByVal Sentence As SentenceInfo) As MemoryResult Implements ITMServerEnabler.UpdateSentence
		Dim NewResult As MemoryResult = Nothing

		' Create a new web service client object.

		Dim Proxy As IClientProxy = m_Proxies.Item(ProxyId)

		' Try to update the sentence.

		If Proxy Is Nothing = False Then
			' Post the request to the web service.

			NewResult = Proxy.UpdateSentence(Sentence)
		End If

		Return NewResult
	End Function

	' *********************************************************************************************************************************
	' Summary:	Performs an Terminology addition.
	' 
	'
	' *********************************************************************************************************************************
	Public Function AddTerminology(ByVal ProxyId As String, _
			ByVal Pair As TerminologyPair) As TerminologyResult Implements ITMServerEnabler.AddTerminology
		Dim NewResult As TerminologyResult = Nothing

		' Create a new web service client object.

		Dim Proxy As IClientProxy = m_Proxies.Item(ProxyId)

		' Try to add the Terminology.

		If Proxy Is Nothing = False Then
			' Post the request to the web service.

			NewResult = Proxy.AddTerminology(Pair)
		End If

		Return NewResult
	End Function

	' *********************************************************************************************************************************
	' Summary:	Performs an Terminology relation deletion.
	' 
	'
	' *********************************************************************************************************************************
	Public Function DeleteRelation(ByVal ProxyId As String, _
			ByVal Relation As RelationInfo) As TerminologyResult Implements ITMServerEnabler.DeleteRelation
		Dim NewResult As TerminologyResult = Nothing

		' Create a new web service client object.

		Dim Proxy As IClientProxy = m_Proxies.Item(ProxyId)

		' Try to delete the Terminology.

		If Proxy Is Nothing = False Then
			' Post the request to the web service.

			NewResult = Proxy.DeleteRelation(Relation)
		End If

		Return NewResult
	End Function

	' *********************************************************************************************************************************
	' Summary:	Updates a lemma.
	' 
	'
	' *********************************************************************************************************************************
	Public Function UpdateLemma(ByVal ProxyId As String, _
		ByVal Lemma As LemmaInfo) As TerminologyResult Implements ITMServerEnabler.UpdateLemma
		Dim NewResult As TerminologyResult = Nothing

		' Create a new web service client object.

		Dim Proxy As IClientProxy = m_Proxies.Item(ProxyId)

		' Try to update the lemma

		If Proxy Is Nothing = False Then
			' Post the request to the web service.

			NewResult = Proxy.UpdateLemma(Lemma)
		End If

		Return NewResult
	End Function

	' *********************************************************************************************************************************
	' Summary:	Retrieves the list of languages enabled in the specified memory.
	' 
	'
	' *********************************************************************************************************************************
	Public Function GetAvailableLanguages(ByVal ProxyId As String, _
			ByVal ForceUpdate As Boolean) As Language() Implements ITMServerEnabler.GetAvailableLanguages
		Dim Results As Language()
		Dim Proxy As IClientProxy = m_Proxies.Item(ProxyId)

		' An empty array, not Nothing, is returned when no proxy is found for ProxyId. COM
		' callers therefore always receive an array.
		ReDim Results(-1)

		If Proxy Is Nothing = False Then
			' ForceUpdate is passed through to the proxy, which decides whether to refresh.
			Results = Proxy.GetAvailableLanguages(ForceUpdate)
		End If

		Return Results
	End Function

	' *********************************************************************************************************************************
	' Summary:	Retrieves the list of terminology attributes in the specified Terminology memory.
	' 
	'
	' *********************************************************************************************************************************
	Public Function GetTerminologyAttributeTypes(ByVal ProxyId As String, _
			ByVal ForceUpdate As Boolean) As TerminologyAttributeTypeDictionary Implements ITMServerEnabler.GetTerminologyAttributeTypes
		' Nothing is returned when no proxy is found for ProxyId. ForceUpdate is passed
		' through to the proxy.
		Dim NewTerminologyAttributes As TerminologyAttributeTypeDictionary = Nothing
		Dim Proxy As IClientProxy = m_Proxies.Item(ProxyId)

		' Post a request to the Web Service to retrieve this information

		If Proxy Is Nothing = False Then
			NewTerminologyAttributes = Proxy.GetTerminologyAttributeTypes(ForceUpdate)
		End If

		Return NewTerminologyAttributes
	End Function

	' *********************************************************************************************************************************
	' Summary:	Performs a batch scan
	' 
	'
	' *********************************************************************************************************************************
	Public Function BatchScan(ByVal ProxyId As String, _
			ByVal BatchScanInfo As BatchScanInfo) As BatchScanResult Implements ITMServerEnabler.BatchScan
		Dim NewResult As BatchScanResult = Nothing

		' Create a new web service client proxy.

		Dim Proxy As IClientProxy = m_Proxies.Item(ProxyId)

		' Execute the Scan

		If Proxy Is Nothing = False Then
			NewResult = Proxy.BatchScan(BatchScanInfo)
		End If

		Return NewResult
	End Function

	' *********************************************************************************************************************************
	' Summary:	Performs a batch lookup
	' 
	'
	' *********************************************************************************************************************************
	Public Function BatchLookup(ByVal ProxyId As String, _
			ByVal BatchLookupInfo As BatchLookupInfo) As BatchLookupResult Implements ITMServerEnabler.BatchLookup
		Dim NewResult As BatchLookupResult = Nothing

		' Create a new web service client proxy.

		Dim Proxy As IClientProxy = m_Proxies.Item(ProxyId)

		' Execute the Scan

		If Proxy Is Nothing = False Then
			NewResult = Proxy.BatchLookup(BatchLookupInfo)
		End If

		Return NewResult
	End Function

	''' <summary>
	''' This requests a floating license from one proxy and returns Nothing when no proxy is
	''' found for ProxyId.
	''' </summary>
	Public Function RequestFloatingLicense(ByVal ProxyId As String, _
			ByVal FloatingLicenseInfo As FloatingLicenseInfo) As FloatingLicenseResult Implements ITMServerEnabler.RequestFloatingLicense
		Dim NewResult As FloatingLicenseResult = Nothing

		' Create a new web service client proxy.

		Dim Proxy As IClientProxy = m_Proxies.Item(ProxyId)

		' Request the license.

		If Proxy Is Nothing = False Then
			NewResult = Proxy.RequestFloatingLicense(FloatingLicenseInfo)
		End If

		Return NewResult
	End Function

	' *********************************************************************************************************************************
	' Summary:	Updates project information.
	' 
	'
	' *********************************************************************************************************************************
	Public Function UpdateProject(ByVal ProxyId As String, _
			ByVal ProjectInfo As ProjectInfo) As ProjectResult Implements ITMServerEnabler.UpdateProject
		Dim NewResult As ProjectResult = Nothing

		' Create a new web service client proxy.

		Dim Proxy As IClientProxy = m_Proxies.Item(ProxyId)

		' Request the update.

		If Proxy Is Nothing = False Then
			NewResult = Proxy.UpdateProject(ProjectInfo)
		End If

		Return NewResult
	End Function

	''' <summary>
	''' This runs an auto search on one proxy and returns Nothing when no proxy is found for
	''' ProxyId.
	''' </summary>
	Public Function AutoSearch(ByVal ProxyId As String, _
			ByVal AutoSearchInfo As AutoSearchInfo) As AutoSearchResult Implements ITMServerEnabler.AutoSearch
		Dim NewResult As AutoSearchResult = Nothing

		' Create a new web service client proxy.

		Dim Proxy As IClientProxy = m_Proxies.Item(ProxyId)

		' Execute the auto search.

		If Proxy Is Nothing = False Then
			NewResult = Proxy.AutoSearch(AutoSearchInfo)
		End If

		Return NewResult
	End Function

	' *********************************************************************************************************************************
	' Summary:	Updates a previously-downloaded project package on TMServer.
	' 
	'
	' *********************************************************************************************************************************
	Public Function UpdateProjectPackage(ByVal ProxyId As String, _
			ByVal ProjectPackageInfo As ProjectPackageInfo) As ProjectPackageResult Implements ITMServerEnabler.UpdateProjectPackage
		Dim NewResult As ProjectPackageResult = Nothing
		Dim Proxy As IClientProxy = m_Proxies.Item(ProxyId)

		' Post a request to the Web Service to update the project package

		If Proxy Is Nothing = False Then
			NewResult = Proxy.UpdateProjectPackage(ProjectPackageInfo)
		End If

		Return NewResult
	End Function

#End Region

#Region " Async Methods "

#Region " AddTranslationPair "

	' *********************************************************************************************************************************
	' Summary:	Performs a memory insertion asynchronously.
	' 
	'
	' *********************************************************************************************************************************
	Public Function BeginAddTranslationPair(ByVal TranslationPair As TranslationPair) As Integer Implements ITMServerEnabler.BeginAddTranslationPair
		' The fan-out methods return how many calls were actually started. This is 0 when no
		' proxies are configured, and can be fewer than the proxy count when a proxy throws
		' ProxyConfigurationException.
		Dim callCounter As Integer = 0
		' Each started call gets its own slot index, taken in the order the calls start. For
		' example, with three proxies where the second throws a configuration exception, the
		' indexes are 0 and 1 and the results array has length 2.
		Dim NextArrayIndex As Integer = 0

		' Perform the request for each of the configured proxies.
		If Me.m_Proxies.Count > 0 Then
			' The callbacks lock m_Proxies too, so none runs before the results array exists.
			SyncLock Me.m_Proxies
			' Configuration failures are skipped, and any other exception is rethrown. Calls
			' already started before the rethrow keep running and still complete through the
			' callback.
			For Each Proxy As IClientProxy In m_Proxies.Values
				Try
					' Perform the asynchronous operation on the web service.

					Proxy.BeginAddTranslationPair(TranslationPair, _
							AddressOf EndAddTranslationPair, _
							New AsyncCallState(m_Proxies.Key(Proxy), NextArrayIndex))

					' Increment the NextArrayIndex

					NextArrayIndex += 1

					' Increment the number of active calls.

					callCounter += 1
				Catch configEx As ProxyConfigurationException
					' Do nothing here other than log the failed call.  The issue has already been traced at the point of the failure.
				Catch
					' Rethrowing leaves later proxies without a call for this request.
					Throw
				End Try
			Next

			' Initialize the m_AddTranslationPairResults object.

			m_AddTranslationPairResults = New MemoryResult(NextArrayIndex - 1) {}
			End SyncLock
		End If

		' Return the number of active calls.

		Return callCounter
	End Function

	' *********************************************************************************************************************************
	' Summary:	Asynchronous completion method for BeginAddTranslationPair().
	' 
	'
	' *********************************************************************************************************************************
	Protected Sub EndAddTranslationPair(ByVal ar As IAsyncResult)
		If ar Is Nothing = True Then
			Throw New ArgumentNullException("ar")
		End If

		' CallState carries the key of the proxy that made the call and, for
		' AddTranslationPair only, its slot in m_AddTranslationPairResults.
		Dim CallState As AsyncCallState = CType(ar.AsyncState, AsyncCallState)

		' Locking m_Proxies makes completion callbacks run one at a time. It also keeps the
		' proxy from being removed between the KeyExists check and the Item lookup.
		SyncLock Me.m_Proxies
			If Me.m_Proxies.KeyExists(CallState.ProxyId) Then
				' Get the Proxy that was processed.

				Dim Proxy As IClientProxy = m_Proxies.Item(CallState.ProxyId)

				' Terminate the call and retrieve the result information.

				If Proxy Is Nothing = False Then
					' Retrieve the call result. The result is placed in the ProxyResults object 
					' that was previously initialized in the BeginAddTranslationPair() method.  There is no 
					' mutual exclusion necessary here: each thread will be writing to and 
					' reading from only it's own element in the array.

					SyncLock Me.m_AddTranslationPairResults
						' The result lands in the slot chosen when the call started, so each
						' proxy's answer keeps its own position in the array.
						Me.m_AddTranslationPairResults(CallState.ArrayIndex) = Proxy.EndAddTranslationPair(ar)

						' Set the proxy id.

						If Me.m_AddTranslationPairResults(CallState.ArrayIndex) IsNot Nothing Then Me.m_AddTranslationPairResults(CallState.ArrayIndex).ProxyId = Proxy.Id
					End SyncLock

					' Call the completed events.

					If Not Me.AreProxiesInAsyncCall() Then
						' Merge the results.

						Dim Results As MemoryResultDictionary = Me.MergeAddTranslationPairResults()

						' The merged event fires once, only after no proxy reports an async
						' call in progress. Results holds one entry per started call, keyed by
						' proxy id.
						RaiseEvent AddTranslationPairCompleted(Results)

						' Clear the results array.

						Me.m_AddTranslationPairResults = Nothing

						' Raise the Completed event.

						RaiseEvent Completed()
					End If

					' Exit the method.
					Return
				End If
			Else
				' A callback for a proxy that is no longer registered is only traced. No
				' result event and no Completed event come from it.
				Tracing.Instance.Trace(Tracing.ts.TraceError, "A callback was received for a proxy that no longer exists.")
			End If
		End SyncLock
	End Sub

#End Region

#Region " AddTranslationPairs "

	' *********************************************************************************************************************************
	' Summary:	Performs a batch memory insertion.
	' 
	'
	' *********************************************************************************************************************************
	Public Function BeginAddTranslationPairs(ByVal Pairs As ProjectTranslationPairs) As Integer Implements ITMServerEnabler.BeginAddTranslationPairs
		' This returns the number of started calls. Each AddTranslationPairsCompleted event
		' carries one proxy's result.
		Dim callCounter As Integer = 0

		' Perform the request for each of the configured proxies.
		If Me.m_Proxies.Count > 0 Then
			' Configuration failures are skipped, and other exceptions end the loop and
			' propagate.
			For Each Proxy As IClientProxy In m_Proxies.Values
				Try
					' Perform the asynchronous operation on the web service.

					Proxy.BeginAddTranslationPairs(Pairs, _
							AddressOf EndAddTranslationPairs, _
							New AsyncCallState(m_Proxies.Key(Proxy)))

					' Increment the number of active calls.

					callCounter += 1
				Catch configEx As ProxyConfigurationException
					' Do nothing here other than log the failed call.  The issue has already been traced at the point of the failure.
				Catch
					Throw
				End Try
			Next
		End If

		' Return the number of active calls.

		Return callCounter
	End Function

	' *********************************************************************************************************************************
	' Summary:	Asynchronous completion method for BeginAddTranslationPairs().
	' 
	'
	' *********************************************************************************************************************************
	Protected Sub EndAddTranslationPairs(ByVal ar As System.IAsyncResult)
		If ar Is Nothing = True Then
			Throw New ArgumentNullException("ar")
		End If

		Dim CallState As AsyncCallState = CType(ar.AsyncState, AsyncCallState)
		Dim CallResult As AddPairsResult

		SyncLock Me.m_Proxies
			If Me.m_Proxies.KeyExists(CallState.ProxyId) Then
				' Get the Proxy that was processed.

				Dim Proxy As IClientProxy = m_Proxies.Item(CallState.ProxyId)

				' Terminate the call and retrieve the result information.

				If Proxy Is Nothing = False Then
					' Unlike the other completion methods, AddTranslationPairsCompleted is
					' raised even when the proxy returns Nothing. Handlers must accept a null
					' result.
					CallResult = Proxy.EndAddTranslationPairs(ar)

					' Set the Proxy Id.

					If CallResult Is Nothing = False Then
						' This uses the key stored in CallState, where the other completion
						' methods use Proxy.Id.
						CallResult.ProxyId = CallState.ProxyId
					End If

					' Call the completed events.

					RaiseEvent AddTranslationPairsCompleted(CallResult)

					' Raise the Completed event on the last call.

					If Not Me.AreProxiesInAsyncCall() Then
						RaiseEvent Completed()
					End If

					' Exit the method.
					Return
				End If
			Else
				Tracing.Instance.Trace(Tracing.ts.TraceError, "A callback was received for a proxy that no longer exists.")
			End If
		End SyncLock
	End Sub

#End Region

#Region " Lookup "

	' *********************************************************************************************************************************
	' Summary:	Performs a memory lookup asynchronously.
	' 
	'
	' *********************************************************************************************************************************
	Public Function BeginLookup(ByVal LookupInfo As LookupInfo) As Integer Implements ITMServerEnabler.BeginLookup
		' This returns the number of started calls. One LookupCompleted event is raised per
		' non-null result.
		Dim callCounter As Integer = 0

		' Perform the request for each of the configured proxies.
		If Me.m_Proxies.Count > 0 Then
			For Each Proxy As IClientProxy In m_Proxies.Values
				Try
					' Perform the asynchronous operation on the web service.

					Proxy.BeginLookup(LookupInfo, _
							AddressOf EndLookup, _
							New AsyncCallState(m_Proxies.Key(Proxy), 0))

					' Increment the number of active calls.

					callCounter += 1
				Catch configEx As ProxyConfigurationException
					' Do nothing here other than log the failed call.  The issue has already been traced at the point of the failure.
				Catch
					Throw
				End Try
			Next
		End If

		' Return the number of active calls.

		Return callCounter
	End Function

	' *********************************************************************************************************************************
	' Summary:	Asynchronous completion method for BeginLookup().
	' 
	'
	' *********************************************************************************************************************************
	Protected Sub EndLookup(ByVal ar As System.IAsyncResult)
		If ar Is Nothing = True Then
			Throw New ArgumentNullException("ar")
		End If

		Dim CallState As AsyncCallState = CType(ar.AsyncState, AsyncCallState)
		Dim CallResult As LookupResult

		SyncLock Me.m_Proxies
			If Me.m_Proxies.KeyExists(CallState.ProxyId) Then
				' Get the Proxy that was processed.

				Dim Proxy As IClientProxy = m_Proxies.Item(CallState.ProxyId)

				' Terminate the call and retrieve the result information.

				If Proxy Is Nothing = False Then
					' LookupCompleted is raised only for a non-null result. Completed is still
					' raised on the last call either way.
					CallResult = Proxy.EndLookup(ar)

					If CallResult Is Nothing = False Then
						CallResult.ProxyId = Proxy.Id

						' Call the completed events.

						RaiseEvent LookupCompleted(CallResult)
					End If

					' Raise the Completed event on the last call.

					If Not Me.AreProxiesInAsyncCall() Then
						RaiseEvent Completed()
					End If

					' Exit the method.
					Return
				End If
			Else
				Tracing.Instance.Trace(Tracing.ts.TraceError, My.Resources.Traces.ProxyDoesNotExist)
			End If
		End SyncLock
	End Sub

#End Region

#Region " Scan "

	' *********************************************************************************************************************************
	' Summary:	Performs a batch scan
	' 
	'
	' *********************************************************************************************************************************
	Public Function BeginScan(ByVal ScanInfo As ScanInfo) As Integer Implements ITMServerEnabler.BeginScan
		' This returns the number of started calls, and the results arrive one per proxy
		' through ScanCompleted.
		Dim callCounter As Integer = 0

		' Perform the request for each of the configured proxies.
		If Me.m_Proxies.Count > 0 Then
			For Each Proxy As IClientProxy In m_Proxies.Values
				Try
					' Perform the asynchronous operation on the web service.

					Proxy.BeginScan(ScanInfo, _
							AddressOf EndScan, _
							New AsyncCallState(m_Proxies.Key(Proxy)))

					' Increment the number of active calls.

					callCounter += 1
				Catch configEx As ProxyConfigurationException
					' Do nothing here other than log the failed call.  The issue has already been traced at the point of the failure.
				Catch
					Throw
				End Try
			Next
		End If

		' Return the number of active calls.

		Return callCounter

	End Function

	' *********************************************************************************************************************************
	' Summary:	Asynchronous completion method for BeginScan().
	' 
	'
	' *********************************************************************************************************************************
	Protected Sub EndScan(ByVal ar As IAsyncResult)
		If ar Is Nothing = True Then
			Throw New ArgumentNullException("ar")
		End If

		Dim CallState As AsyncCallState = CType(ar.AsyncState, AsyncCallState)
		Dim CallResult As ScanResult

		SyncLock Me.m_Proxies
			If Me.m_Proxies.KeyExists(CallState.ProxyId) Then
				' Get the Proxy that was processed.

				Dim Proxy As IClientProxy = m_Proxies.Item(CallState.ProxyId)

				' Terminate the call and retrieve the result information.

				If Proxy Is Nothing = False Then
					' A null result raises no ScanCompleted event, but the last callback still
					' raises Completed.
					CallResult = Proxy.EndScan(ar)

					If CallResult Is Nothing = False Then
						CallResult.ProxyId = Proxy.Id

						' Call the completed events.

						RaiseEvent ScanCompleted(CallResult)
					End If

					' Raise the Completed event on the last call.

					If Not Me.AreProxiesInAsyncCall() Then
						RaiseEvent Completed()
					End If

					' Exit the method.
					Return
				End If
			Else
				Tracing.Instance.Trace(Tracing.ts.TraceError, My.Resources.Traces.ProxyDoesNotExist)
			End If
		End SyncLock
	End Sub

#End Region

#Region " DeleteSentence "

	' *********************************************************************************************************************************
	' Summary:	Performs a sentence deletion asynchronously.
	' 
	'
	' *********************************************************************************************************************************
	Public Function BeginDeleteSentence(ByVal Sentence As SentenceInfo) As Integer Implements ITMServerEnabler.BeginDeleteSentence
		' This returns the number of started calls, and the results arrive one per proxy
		' through DeleteSentenceCompleted.
		Dim callCounter As Integer = 0

		' Perform the request for each of the configured proxies.
		If Me.m_Proxies.Count > 0 Then
			For Each Proxy As IClientProxy In m_Proxies.Values
				Try
					' Perform the asynchronous operation on the web service.

					Proxy.BeginDeleteSentence(Sentence, _
							AddressOf EndDeleteSentence, _
							New AsyncCallState(m_Proxies.Key(Proxy)))

					' Increment the number of active calls.

					callCounter += 1
				Catch configEx As ProxyConfigurationException
					' Do nothing here other than log the failed call.  The issue has already been traced at the point of the failure.
				Catch
					Throw
				End Try
			Next
		End If

		' Return the number of active calls.

		Return callCounter
	End Function

	' *********************************************************************************************************************************
	' Summary:	Asynchronous completion method for BeginDeleteSentence().
	' 
	'
	' *********************************************************************************************************************************
	Public Sub EndDeleteSentence(ByVal ar As IAsyncResult)
		If ar Is Nothing = True Then
			Throw New ArgumentNullException("ar")
		End If

		Dim CallState As AsyncCallState = CType(ar.AsyncState, AsyncCallState)
		Dim CallResult As MemoryResult

		SyncLock Me.m_Proxies
			If Me.m_Proxies.KeyExists(CallState.ProxyId) Then
				' Get the Proxy that was processed.

				Dim Proxy As IClientProxy = m_Proxies.Item(CallState.ProxyId)

				' Terminate the call and retrieve the result information.

				If Proxy Is Nothing = False Then
					' A null result raises no DeleteSentenceCompleted event, but the last
					' callback still raises Completed.
					CallResult = Proxy.EndDeleteSentence(ar)

					If CallResult Is Nothing = False Then
						CallResult.ProxyId = Proxy.Id

						' Call the completed events.

						RaiseEvent DeleteSentenceCompleted(CallResult)
					End If

					' Raise the Completed event on the last call.

					If Not Me.AreProxiesInAsyncCall() Then
						RaiseEvent Completed()
					End If

					' Exit the method.
					Return
				End If
			Else
				Tracing.Instance.Trace(Tracing.ts.TraceError, My.Resources.Traces.ProxyDoesNotExist)
			End If
		End SyncLock
	End Sub

#End Region

#Region " UpdateSentence "

	' *********************************************************************************************************************************
	' Summary:	Performs a sentence update asynchronously.
	' 
	'
	' *********************************************************************************************************************************
	Public Function BeginUpdateSentence(ByVal Sentence As SentenceInfo) As Integer Implements ITMServerEnabler.BeginUpdateSentence
		' This returns the number of started calls, and the results arrive one per proxy
		' through UpdateSentenceCompleted.
		Dim callCounter As Integer = 0

		' Perform the request for each of the configured proxies.
		If Me.m_Proxies.Count > 0 Then
			For Each Proxy As IClientProxy In m_Proxies.Values
				Try
					' Perform the asynchronous operation on the web service.

					Proxy.BeginUpdateSentence( _
							Sentence, _
							AddressOf EndUpdateSentence, _
							New AsyncCallState(m_Proxies.Key(Proxy)))


					' Increment the number of active calls.

					callCounter += 1
				Catch configEx As ProxyConfigurationException
					' Do nothing here other than log the failed call.  The issue has already been traced at the point of the failure.
				Catch
					Throw
				End Try
			Next
		End If

		' Return the number of active calls.

		Return callCounter
	End Function

	' *********************************************************************************************************************************
	' Summary:	Asynchronous completion method for BeginUpdateSentence().
	' 
	'
	' *********************************************************************************************************************************
	Public Sub EndUpdateSentence(ByVal ar As IAsyncResult)
		If ar Is Nothing = True Then
			Throw New ArgumentNullException("ar")
		End If

		Dim CallState As AsyncCallState = CType(ar.AsyncState, AsyncCallState)
		Dim CallResult As MemoryResult

		SyncLock Me.m_Proxies
			If Me.m_Proxies.KeyExists(CallState.ProxyId) Then
				' Get the Proxy that was processed.

				Dim Proxy As IClientProxy = m_Proxies.Item(CallState.ProxyId)

				' Terminate the call and retrieve the result information.

				If Proxy Is Nothing = False Then
					CallResult = Proxy.EndUpdateSentence(ar)

					If CallResult Is Nothing = False Then
						CallResult.ProxyId = Proxy.Id

						' Call the completed events.

						RaiseEvent UpdateSentenceCompleted(CallResult)
					End If

					' Raise the Completed event on the last call.

					If Not Me.AreProxiesInAsyncCall() Then
						RaiseEvent Completed()
					End If

					' Exit the method.
					Return
				End If
			Else
				Tracing.Instance.Trace(Tracing.ts.TraceError, My.Resources.Traces.ProxyDoesNotExist)
			End If
		End SyncLock
	End Sub

#End Region

#Region " AddTerminology "

	' *********************************************************************************************************************************
	' Summary:	Performs an Terminology addition asynchronously.
	' 
	'
	' *********************************************************************************************************************************
	Public Function BeginAddTerminology(ByVal Pair As TerminologyPair) As Integer Implements ITMServerEnabler.BeginAddTerminology
		' This returns the number of started calls, and the results arrive one per proxy
		' through AddTerminologyCompleted.
		Dim callCounter As Integer = 0

		' Perform the request for each of the configured proxies.
		If Me.m_Proxies.Count > 0 Then
			For Each Proxy As IClientProxy In m_Proxies.Values
				Try
					' Perform the asynchronous operation on the web service.

					Proxy.BeginAddTerminology(Pair, _
							AddressOf EndAddTerminology, _
							New AsyncCallState(m_Proxies.Key(Proxy)))

					' Increment the number of active calls.

					callCounter += 1
				Catch configEx As ProxyConfigurationException
					' Do nothing here other than log the failed call.  The issue has already been traced at the point of the failure.
				Catch
					Throw
				End Try
			Next
		End If

		' Return the number of active calls.

		Return callCounter
	End Function

	' *********************************************************************************************************************************
	' Summary:	Asynchronous completion method for BeginAddTerminology().
	' 
	'
	' *********************************************************************************************************************************
	Public Sub EndAddTerminology(ByVal ar As IAsyncResult)
		If ar Is Nothing = True Then
			Throw New ArgumentNullException("ar")
		End If

		Dim CallState As AsyncCallState = CType(ar.AsyncState, AsyncCallState)
		Dim CallResult As TerminologyResult

		SyncLock Me.m_Proxies
			If Me.m_Proxies.KeyExists(CallState.ProxyId) Then
				' Get the Proxy that was processed.

				Dim Proxy As IClientProxy = m_Proxies.Item(CallState.ProxyId)

				' Terminate the call and retrieve the result information.

				If Proxy Is Nothing = False Then
					CallResult = Proxy.EndAddTerminology(ar)

					If CallResult Is Nothing = False Then
						CallResult.ProxyId = Proxy.Id

						' Call the completed events.

						RaiseEvent AddTerminologyCompleted(CallResult)
					End If

					' Raise the Completed event on the last call.

					If Not Me.AreProxiesInAsyncCall() Then
						RaiseEvent Completed()
					End If

					' Exit the method.
					Return
				End If
			Else
				Tracing.Instance.Trace(Tracing.ts.TraceError, My.Resources.Traces.ProxyDoesNotExist)
			End If
		End SyncLock
	End Sub

#End Region

#Region " DeleteRelation "

	' *********************************************************************************************************************************
	' Summary:	Performs an Terminology relation deletion asynchronously.
	' 
	'
	' *********************************************************************************************************************************
	Public Function BeginDeleteRelation(ByVal Relation As RelationInfo) As Integer Implements ITMServerEnabler.BeginDeleteRelation
		' This returns the number of started calls, and the results arrive one per proxy
		' through DeleteRelationCompleted.
		Dim callCounter As Integer = 0

		' Perform the request for each of the configured proxies.
		If Me.m_Proxies.Count > 0 Then
			For Each Proxy As IClientProxy In m_Proxies.Values
				Try
					' Perform the asynchronous operation on the web service.

					Proxy.BeginDeleteRelation(Relation, _
							AddressOf EndDeleteRelation, _
							New AsyncCallState(m_Proxies.Key(Proxy)))

					' Increment the number of active calls.

					callCounter += 1
				Catch configEx As ProxyConfigurationException
					' Do nothing here other than log the failed call.  The issue has already been traced at the point of the failure.
				Catch
					Throw
				End Try
			Next
		End If

		' Return the number of active calls.

		Return callCounter
	End Function

	' *********************************************************************************************************************************
	' Summary:	Asynchronous completion method for BeginDeleteRelation().
	' 
	'
	' *********************************************************************************************************************************
	Public Sub EndDeleteRelation(ByVal ar As IAsyncResult)
		If ar Is Nothing = True Then
			Throw New ArgumentNullException("ar")
		End If

		Dim CallState As AsyncCallState = CType(ar.AsyncState, AsyncCallState)
		Dim CallResult As TerminologyResult

		SyncLock Me.m_Proxies
			If Me.m_Proxies.KeyExists(CallState.ProxyId) Then
				' Get the Proxy that was processed.

				Dim Proxy As IClientProxy = m_Proxies.Item(CallState.ProxyId)

				' Terminate the call and retrieve the result information.

				If Proxy Is Nothing = False Then
					CallResult = Proxy.EndDeleteRelation(ar)

					If CallResult Is Nothing = False Then
						CallResult.ProxyId = Proxy.Id

						' Call the completed events.

						RaiseEvent DeleteRelationCompleted(CallResult)
					End If

					' Raise the Completed event on the last call.

					If Not Me.AreProxiesInAsyncCall() Then
						RaiseEvent Completed()
					End If

					' Exit the method.
					Return
				End If
			Else
				Tracing.Instance.Trace(Tracing.ts.TraceError, My.Resources.Traces.ProxyDoesNotExist)
			End If
		End SyncLock
	End Sub

#End Region

#Region " UpdateLemma "

	' *********************************************************************************************************************************
	' Summary:	Performs an update to a lemma asynchronously.
	' 
	'
	' *********************************************************************************************************************************
	Public Function BeginUpdateLemma(ByVal Lemma As LemmaInfo) As Integer Implements ITMServerEnabler.BeginUpdateLemma
		' This returns the number of started calls, and the results arrive one per proxy
		' through UpdateLemmaCompleted.
		Dim callCounter As Integer = 0

		' Perform the request for each of the configured proxies.
		If Me.m_Proxies.Count > 0 Then
			For Each Proxy As IClientProxy In m_Proxies.Values
				Try
					' Perform the asynchronous operation on the web service.

					Proxy.BeginUpdateLemma(Lemma, _
							AddressOf EndUpdateLemma, _
							New AsyncCallState(m_Proxies.Key(Proxy)))

					' Increment the number of active calls.

					callCounter += 1
				Catch configEx As ProxyConfigurationException
					' Do nothing here other than log the failed call.  The issue has already been traced at the point of the failure.
				Catch
					Throw
				End Try
			Next
		End If

		' Return the number of active calls.

		Return callCounter
	End Function

	' *********************************************************************************************************************************
	' Summary:	Asynchronous completion method for BeginUpdateLemma().
	' 
	'
	' *********************************************************************************************************************************
	Public Sub EndUpdateLemma(ByVal ar As IAsyncResult)
		If ar Is Nothing = True Then
			Throw New ArgumentNullException("ar")
		End If

		Dim CallState As AsyncCallState = CType(ar.AsyncState, AsyncCallState)
		Dim CallResult As TerminologyResult

		SyncLock Me.m_Proxies
			If Me.m_Proxies.KeyExists(CallState.ProxyId) Then
				' Get the Proxy that was processed.

				Dim Proxy As IClientProxy = m_Proxies.Item(CallState.ProxyId)

				' Terminate the call and retrieve the result information.

				If Proxy Is Nothing = False Then
					CallResult = Proxy.EndUpdateLemma(ar)

					If CallResult Is Nothing = False Then
						CallResult.ProxyId = Proxy.Id

						' Call the completed events.

						RaiseEvent UpdateLemmaCompleted(CallResult)
					End If

					' Raise the Completed event on the last call.

					If Not Me.AreProxiesInAsyncCall() Then
						RaiseEvent Completed()
					End If

					' Exit the method.
					Return
				End If
			Else
				Tracing.Instance.Trace(Tracing.ts.TraceError, My.Resources.Traces.ProxyDoesNotExist)
			End If
		End SyncLock
	End Sub

#End Region

#Region " BatchScan "

	' *********************************************************************************************************************************
	' Summary:	Performs a batch scan asynchronously.
	' 
	'
	' *********************************************************************************************************************************
	Public Function BeginBatchScan(ByVal BatchScanInfo As BatchScanInfo) As Integer Implements ITMServerEnabler.BeginBatchScan
		' This returns the number of started calls, and the results arrive one per proxy
		' through BatchScanCompleted.
		Dim callCounter As Integer = 0

		' Perform the request for each of the configured proxies.
		If Me.m_Proxies.Count > 0 Then
			For Each Proxy As IClientProxy In m_Proxies.Values
				Try
					' Perform the asynchronous operation on the web service.

					Proxy.BeginBatchScan(BatchScanInfo, _
							AddressOf EndBatchScan, _
							New AsyncCallState(m_Proxies.Key(Proxy)))

					' Increment the number of active calls.

					callCounter += 1
				Catch configEx As ProxyConfigurationException
					' Do nothing here other than log the failed call.  The issue has already been traced at the point of the failure.
				Catch
					Throw
				End Try
			Next
		End If

		' Return the number of active calls.

		Return callCounter
	End Function

	' *********************************************************************************************************************************
	' Summary:	Asynchronous completion method for BeginBatchScan().
	' 
	'
	' *********************************************************************************************************************************
	Protected Sub EndBatchScan(ByVal ar As IAsyncResult)
		If ar Is Nothing = True Then
			Throw New ArgumentNullException("ar")
		End If

		Dim CallState As AsyncCallState = CType(ar.AsyncState, AsyncCallState)
		Dim CallResult As BatchScanResult

		SyncLock Me.m_Proxies
			If Me.m_Proxies.KeyExists(CallState.ProxyId) Then
				' Get the Proxy that was processed.

				Dim Proxy As IClientProxy = m_Proxies.Item(CallState.ProxyId)

				' Terminate the call and retrieve the result information.

				If Proxy Is Nothing = False Then
					CallResult = Proxy.EndBatchScan(ar)

					If CallResult Is Nothing = False Then
						CallResult.ProxyId = Proxy.Id

						' Call the completed events.

						RaiseEvent BatchScanCompleted(CallResult)
					End If

					' Raise the Completed event on the last call.

					If Not Me.AreProxiesInAsyncCall() Then
						RaiseEvent Completed()
					End If

					' Exit the method.
					Return
				End If
			Else
				Tracing.Instance.Trace(Tracing.ts.TraceError, My.Resources.Traces.ProxyDoesNotExist)
			End If
		End SyncLock
	End Sub

#End Region

#Region " BatchLookup "

	' *********************************************************************************************************************************
	' Summary:	Performs a batch lookup asynchronously.
	' 
	'
	' *********************************************************************************************************************************
	Public Function BeginBatchLookup(ByVal BatchLookupInfo As BatchLookupInfo) As Integer Implements ITMServerEnabler.BeginBatchLookup
		' This returns the number of started calls, and the results arrive one per proxy
		' through BatchLookupCompleted.
		Dim callCounter As Integer = 0

		' Perform the request for each of the configured proxies.
		If Me.m_Proxies.Count > 0 Then
			For Each Proxy As IClientProxy In m_Proxies.Values
				Try
					' Perform the asynchronous operation on the web service.

					Proxy.BeginBatchLookup(BatchLookupInfo, _
							AddressOf EndBatchLookup, _
							New AsyncCallState(m_Proxies.Key(Proxy), 0))

					' Increment the number of active calls.

					callCounter += 1
				Catch configEx As ProxyConfigurationException
					' Do nothing here other than log the failed call.  The issue has already been traced at the point of the failure.
				Catch
					Throw
				End Try
			Next
		End If

		' Return the number of active calls.

		Return callCounter
	End Function

	' *********************************************************************************************************************************
	' Summary:	Asynchronous completion method for BeginBatchLookup().
	' 
	'
	' *********************************************************************************************************************************
	Protected Sub EndBatchLookup(ByVal ar As IAsyncResult)
		If ar Is Nothing = True Then
			Throw New ArgumentNullException("ar")
		End If

		Dim CallState As AsyncCallState = CType(ar.AsyncState, AsyncCallState)
		Dim CallResult As BatchLookupResult

		SyncLock Me.m_Proxies
			If Me.m_Proxies.KeyExists(CallState.ProxyId) Then
				' Get the Proxy that was processed.

				Dim Proxy As IClientProxy = m_Proxies.Item(CallState.ProxyId)

				' Terminate the call and retrieve the result information.

				If Proxy Is Nothing = False Then
					CallResult = Proxy.EndBatchLookup(ar)

					If CallResult Is Nothing = False Then
						CallResult.ProxyId = Proxy.Id

						' Call the completed events.

						RaiseEvent BatchLookupCompleted(CallResult)
					End If

					' Raise the Completed event on the last call.

					If Not Me.AreProxiesInAsyncCall() Then
						RaiseEvent Completed()
					End If

					' Exit the method.
					Return
				End If
			Else
				Tracing.Instance.Trace(Tracing.ts.TraceError, My.Resources.Traces.ProxyDoesNotExist)
			End If
		End SyncLock
	End Sub

#End Region

#Region " UpdateProject "

	' *********************************************************************************************************************************
	' Summary:	Performs a project update asynchronously.
	' 
	'
	' *********************************************************************************************************************************
	Public Function BeginUpdateProject(ByVal ProjectInfo As ProjectInfo) As Integer Implements ITMServerEnabler.BeginUpdateProject
		' This returns the number of started calls, and the results arrive one per proxy
		' through UpdateProjectCompleted.
		Dim callCounter As Integer = 0

		' Perform the request for each of the configured proxies.
		If Me.m_Proxies.Count > 0 Then
			For Each Proxy As IClientProxy In m_Proxies.Values
				Try
					' Perform the asynchronous operation on the web service.

					Proxy.BeginUpdateProject(ProjectInfo, _
							AddressOf EndUpdateProject, _
							New AsyncCallState(m_Proxies.Key(Proxy), 0))

					' Increment the number of active calls.

					callCounter += 1
				Catch configEx As ProxyConfigurationException
					' Do nothing here other than log the failed call.  The issue has already been traced at the point of the failure.
				Catch
					Throw
				End Try
			Next
		End If

		' Return the number of active calls.

		Return callCounter
	End Function

	' *********************************************************************************************************************************
	' Summary:	Asynchronous completion method for BeginUpdateProject().
	' 
	'
	' *********************************************************************************************************************************
	Protected Sub EndUpdateProject(ByVal ar As IAsyncResult)
		If ar Is Nothing = True Then
			Throw New ArgumentNullException("ar")
		End If

		Dim CallState As AsyncCallState = CType(ar.AsyncState, AsyncCallState)
		Dim CallResult As ProjectResult

		SyncLock Me.m_Proxies
			If Me.m_Proxies.KeyExists(CallState.ProxyId) Then
				' Get the Proxy that was processed.

				Dim Proxy As IClientProxy = m_Proxies.Item(CallState.ProxyId)

				' Terminate the call and retrieve the result information.

				If Proxy Is Nothing = False Then
					CallResult = Proxy.EndUpdateProject(ar)

					If CallResult Is Nothing = False Then
						CallResult.ProxyId = Proxy.Id

						' Call the completed events.

						RaiseEvent UpdateProjectCompleted(CallResult)
					End If

					' Raise the Completed event on the last call.

					If Not Me.AreProxiesInAsyncCall() Then
						RaiseEvent Completed()
					End If

					' Exit the method.
					Return
				End If
			Else
				Tracing.Instance.Trace(Tracing.ts.TraceError, My.Resources.Traces.ProxyDoesNotExist)
			End If
		End SyncLock
	End Sub

#End Region

#Region " AutoSearch "

	' *********************************************************************************************************************************
	' Summary:	Performs a auto search asynchronously.
	' 
	'
	' *********************************************************************************************************************************
	Public Function BeginAutoSearch(ByVal AutoSearchInfo As AutoSearchInfo) As Integer Implements ITMServerEnabler.BeginAutoSearch
		' This returns the number of started calls, and the results arrive one per proxy
		' through AutoSearchCompleted.
		Dim callCounter As Integer = 0

		' Perform the request for each of the configured proxies.
		If Me.m_Proxies.Count > 0 Then
			For Each Proxy As IClientProxy In m_Proxies.Values
				Try
					' Perform the asynchronous operation on the web service.

					Proxy.BeginAutoSearch(AutoSearchInfo, _
							AddressOf EndAutoSearch, _
							New AsyncCallState(m_Proxies.Key(Proxy), 0))

					' Increment the number of active calls.

					callCounter += 1
				Catch configEx As ProxyConfigurationException
					' Do nothing here other than log the failed call.  The issue has already been traced at the point of the failure.
				Catch
					Throw
				End Try
			Next
		End If

		' Return the number of active calls.

		Return callCounter
	End Function

	' *********************************************************************************************************************************
	' Summary:	Asynchronous completion method for BeginAutoSearch().
	' 
	'
	' *********************************************************************************************************************************
	Protected Sub EndAutoSearch(ByVal ar As IAsyncResult)
		If ar Is Nothing = True Then
			Throw New ArgumentNullException("ar")
		End If

		Dim CallState As AsyncCallState = CType(ar.AsyncState, AsyncCallState)
		Dim CallResult As AutoSearchResult

		SyncLock Me.m_Proxies
			If Me.m_Proxies.KeyExists(CallState.ProxyId) Then
				' Get the Proxy that was processed.

				Dim Proxy As IClientProxy = m_Proxies.Item(CallState.ProxyId)

				' Terminate the call and retrieve the result information.

				If Proxy Is Nothing = False Then
					CallResult = Proxy.EndAutoSearch(ar)

					If CallResult Is Nothing = False Then
						CallResult.ProxyId = Proxy.Id

						' Call the completed events.

						RaiseEvent AutoSearchCompleted(CallResult)
					End If

					' Raise the Completed event on the last call.

					If Not Me.AreProxiesInAsyncCall() Then
						RaiseEvent Completed()
					End If

					' Exit the method.
					Return
				End If
			Else
				Tracing.Instance.Trace(Tracing.ts.TraceError, My.Resources.Traces.ProxyDoesNotExist)
			End If
		End SyncLock
	End Sub

#End Region

#Region " UpdateProjectPackage "

	' *********************************************************************************************************************************
	' Summary:	Performs a project package update asynchronously.
	' 
	'
	' *********************************************************************************************************************************
	Public Function BeginUpdateProjectPackage(ByVal ProjectPackageInfo As ProjectPackageInfo) As Integer Implements ITMServerEnabler.BeginUpdateProjectPackage
		' This returns the number of started calls, and the results arrive one per proxy
		' through UpdateProjectPackageCompleted.
		Dim callCounter As Integer = 0

		' Perform the request for each of the configured proxies.
		If Me.m_Proxies.Count > 0 Then
			For Each Proxy As IClientProxy In m_Proxies.Values
				Try
					' Perform the asynchronous operation on the web service.

					Proxy.BeginUpdateProjectPackage(ProjectPackageInfo, _
							AddressOf EndUpdateProjectPackage, _
							New AsyncCallState(m_Proxies.Key(Proxy), 0))

					' Increment the number of active calls.

					callCounter += 1
				Catch configEx As ProxyConfigurationException
					' Do nothing here other than log the failed call.  The issue has already been traced at the point of the failure.
				Catch
					Throw
				End Try
			Next
		End If

		' Return the number of active calls.

		Return callCounter
	End Function

	' *********************************************************************************************************************************
	' Summary:	Asynchronous completion method for BeginUpdateProjectPackage().
	' 
	'
	' *********************************************************************************************************************************
	Protected Sub EndUpdateProjectPackage(ByVal ar As IAsyncResult)
		If ar Is Nothing = True Then
			Throw New ArgumentNullException("ar")
		End If

		Dim CallState As AsyncCallState = CType(ar.AsyncState, AsyncCallState)
		Dim CallResult As ProjectPackageResult

		SyncLock Me.m_Proxies
			If Me.m_Proxies.KeyExists(CallState.ProxyId) Then
				' Get the Proxy that was processed.

				Dim Proxy As IClientProxy = m_Proxies.Item(CallState.ProxyId)

				' Terminate the call and retrieve the result information.

				If Proxy Is Nothing = False Then
					CallResult = Proxy.EndUpdateProjectPackage(ar)

					If CallResult Is Nothing = False Then
						CallResult.ProxyId = Proxy.Id

						' Call the completed events.

						RaiseEvent UpdateProjectPackageCompleted(CallResult)
					End If

					' Raise the Completed event on the last call.

					If Not Me.AreProxiesInAsyncCall() Then
						RaiseEvent Completed()
					End If

					' Exit the method.
					Return
				End If
			Else
				Tracing.Instance.Trace(Tracing.ts.TraceError, My.Resources.Traces.ProxyDoesNotExist)
			End If
		End SyncLock
	End Sub

#End Region

#End Region

#Region " Utility Methods "

	' *********************************************************************************************************************************
	' Summary:	Merges AddResults result object into its final results.
	' 
	'
	' *********************************************************************************************************************************
	Protected Function MergeAddTranslationPairResults() As MemoryResultDictionary
		Dim Results As New MemoryResultDictionary()

		' Each result's ProxyId was set in EndAddTranslationPair and becomes the dictionary key.
		' A slot whose proxy returned no result is skipped.
		For i As Integer = Me.m_AddTranslationPairResults.GetLowerBound(0) To Me.m_AddTranslationPairResults.GetUpperBound(0)
			If Me.m_AddTranslationPairResults(i) IsNot Nothing Then Results.Add(Me.m_AddTranslationPairResults(i).ProxyId(), Me.m_AddTranslationPairResults(i))
		Next

		Return Results
	End Function

	' *********************************************************************************************************************************
	' Summary:	Loops through proxies to see if any are still performing an asynchronous call.
	' 
	'
	' *********************************************************************************************************************************
	Private Function AreProxiesInAsyncCall() As Boolean
		' This returns True while any registered proxy is still in an async call, and False
		' when the dictionary is empty. The completion methods use its negation to detect the
		' last callback.
		Tracing.Instance.Trace(Tracing.ts.TraceVerbose, My.Resources.Traces.AreProxiesInAsyncCallIn)

		' We want this to be a sort of NOR calculation (no proxies in async).
		' We'll stick with OR and throw in the NOT for a similar effect.
		Dim AnyInAsyncCall As Boolean
		' Callers already hold this lock on the same thread. SyncLock is re-entrant for the
		' owning thread, so this nested lock does not block.
		SyncLock Me.m_Proxies
			For Each Proxy As IClientProxy In Me.m_Proxies.Values
				' If any proxy is in async call, then the result will be TRUE.
				AnyInAsyncCall = AnyInAsyncCall Or Proxy.IsInAsyncCall
			Next
		End SyncLock
		Return AnyInAsyncCall
	End Function

#End Region

#Region " Proxy Management "

	' *********************************************************************************************************************************
	' Summary:	Creates a new instance of a TMServerProxy object.  If succesful, the method will return the string representation of the key used to access
	'   	the object using the GetProxy method.
	' 
	'
	' *********************************************************************************************************************************
	Public Function CreateProxy(ByVal NewConfiguration As ProxyConfiguration) As String Implements ITMServerEnabler.CreateProxy
		If NewConfiguration Is Nothing = True Then
			Throw New ArgumentNullException("NewConfiguration")
		End If

		' Create a new proxy object.

		Dim NewProxy As IClientProxy
		' This stays String.Empty unless a key is obtained below.
		Dim NewProxyKey As String = String.Empty


		' Attempt to add the proxy.

		If NewConfiguration.IsValid() Then
			Tracing.Instance.Trace(Tracing.ts.TraceVerbose, "Creating new proxy")

			' Binary TCP configurations get a BinaryTcpProxy. Every other valid configuration
			' gets a SoapProxy.
			If NewConfiguration.IsBinaryTcp() Then
				Tracing.Instance.Trace(Tracing.ts.TraceVerbose, "Creating new Binary TCP proxy")

				NewProxy = New BinaryTcpProxy(NewConfiguration)
			Else
				NewProxy = New SoapProxy(NewConfiguration)
			End If

			' When a proxy with the same Id is already registered, that existing proxy is kept
			' and its key returned. The newly built proxy is not added, and is disposed.
			If m_Proxies.KeyExists(NewProxy.Id) = False Then
				NewProxyKey = m_Proxies.Add(NewProxy)
				Tracing.Instance.Trace(Tracing.ts.TraceVerbose, "New proxy key: " & NewProxyKey)

				' An empty key from Add means the proxy was not registered. Handlers are then
				' not wired, and String.Empty is returned to the caller.
				If NewProxyKey <> String.Empty Then
					' Add the event handlers.

					AddHandler NewProxy.Progress, AddressOf Me.OnProxyProgress
					AddHandler NewProxy.Completed, AddressOf Me.OnProxyCompleted

					Tracing.Instance.Trace(Tracing.ts.TraceVerbose, "Proxy event handlers added")
				End If
			Else
				Dim ExistingProxy As IClientProxy = m_Proxies.Item(NewProxy.Id)
				NewProxy.Dispose()

				NewProxyKey = ExistingProxy.Id

				Tracing.Instance.Trace(Tracing.ts.TraceVerbose, "Existing proxy key: " & NewProxyKey)

				If NewProxyKey <> String.Empty Then
					' The handlers are removed first, so each stays added once.
					RemoveHandler ExistingProxy.Progress, AddressOf Me.OnProxyProgress
					RemoveHandler ExistingProxy.Completed, AddressOf Me.OnProxyCompleted
					AddHandler ExistingProxy.Progress, AddressOf Me.OnProxyProgress
					AddHandler ExistingProxy.Completed, AddressOf Me.OnProxyCompleted

					Tracing.Instance.Trace(Tracing.ts.TraceVerbose, "Proxy event handlers added")
				End If
			End If
		Else
			' An invalid configuration throws before any proxy object is built.
			Throw New TMServerEnablerException(My.Resources.Exceptions.InvalidProxyConfig)
		End If

		Return NewProxyKey
	End Function

	' *********************************************************************************************************************************
	' Summary:	Configures an existing proxy object.  If ProxyId is not a valid key, an argument exception will be thrown.
	' 
	'
	' *********************************************************************************************************************************
	Public Sub ConfigureProxy(ByVal ProxyId As String, ByVal NewConfiguration As ProxyConfiguration) Implements ITMServerEnabler.ConfigureProxy
		If ProxyId Is Nothing = True Then
			Throw New ArgumentNullException("ProxyId")
		End If

		If NewConfiguration Is Nothing = True Then
			Throw New ArgumentNullException("NewConfiguration")
		End If

		' Validate the proxy.

		If NewConfiguration.IsValid() Then
			' This reconfigures the proxy in place, and its key does not change.
			Me.m_Proxies.Item(ProxyId).Configure(NewConfiguration)
		Else
			Throw New TMServerEnablerException(ExHandler.GetString("InvalidProxyConfigUpdate"))
		End If
	End Sub

	' *********************************************************************************************************************************
	' Summary:	Removes a proxy object.  The method won't remove a proxy that has asynchronous calls executing against it.
	' 
	'
	' *********************************************************************************************************************************
	Public Sub RemoveProxy(ByVal ProxyId As String) Implements ITMServerEnabler.RemoveProxy
		' An unknown or absent ProxyId is ignored without error.
		If Me.m_Proxies.KeyExists(ProxyId) = True Then
			Dim Proxy As IClientProxy = m_Proxies.Item(ProxyId)

			' A proxy with a call in flight is not removed, because its callback would
			' otherwise find no proxy and its result would be dropped.
			If Proxy.IsInAsyncCall = False Then
				' The proxy leaves the dictionary before it is disposed, so no other code can
				' look it up while it is being torn down.
				m_Proxies.Remove(ProxyId)

				Proxy.Dispose()
			Else
				Throw New TMServerEnablerException(ExHandler.GetString("NoRemoveInAsyncCall"))
			End If
		End If

		' If the proxy doesn't exist then do nothing.
	End Sub

#End Region

#Region " Enabler Management "

	' *********************************************************************************************************************************
	' Summary:	Pings each enabler created in the current instance and verifies that its web service can be reached.
	' 
	'
	' *********************************************************************************************************************************
	Public Function IsAlive() As Boolean Implements ITMServerEnabler.IsAlive
		' With no proxies configured this returns False, the default Boolean value.
		If Me.m_Proxies.Count > 0 Then
			IsAlive = True

			For Each Proxy As IClientProxy In Me.m_Proxies.Values
				Tracing.Instance.Trace(Tracing.ts.TraceVerbose, "About to ping " & CStr(Proxy.GetHashCode))

				Try
					' The non-short-circuit And means every proxy is still pinged after one
					' has failed. A ping that throws counts as not alive, and the loop goes on
					' to the next proxy.
					IsAlive = IsAlive And Proxy.IsAlive
				Catch ex As Exception
					IsAlive = False

					Tracing.Instance.Trace(Tracing.ts.TraceError, ex)
				End Try
			Next
		End If
	End Function

	' *********************************************************************************************************************************
	' Summary:	Pings the given enabler and verifies that its web service can be reached.
	' 
	'
	' *********************************************************************************************************************************
	Public Function IsProxyAlive(ByVal ProxyId As String) As Boolean Implements ITMServerEnabler.IsProxyAlive
		If Me.m_Proxies.KeyExists(ProxyId) = True Then
			' Unlike IsAlive, exceptions from the ping propagate to the caller here.
			Return Me.m_Proxies.Item(ProxyId).IsAlive
		Else
			' An unknown ProxyId throws rather than returning False.
			Throw New TMServerEnablerException(My.Resources.Exceptions.InvalidProxyID)
		End If
	End Function

#End Region

#Region " Event Management "

#Region " Delegates "

	Public Delegate Sub CompletedEventHandler()

	''' <summary>
	''' PercentComplete is passed on unchanged from the proxy's ProgressEventArgs.
	''' </summary>
	Public Delegate Sub ProgressEventHandler(ByVal PercentComplete As Short)
	Public Delegate Sub ScanCompletedEventHandler(ByVal Results As ScanResult)
	Public Delegate Sub LookupCompletedEventHandler(ByVal Results As LookupResult)

	''' <summary>
	''' The AddTranslationPair fan-out delivers every proxy's result at once in a dictionary
	''' keyed by proxy id. The other operations deliver one result per proxy.
	''' </summary>
	Public Delegate Sub AddTranslationPairCompletedEventHandler(ByVal Results As MemoryResultDictionary)
	Public Delegate Sub AddTranslationPairsCompletedEventHandler(ByVal Results As AddPairsResult)
	Public Delegate Sub DeleteSentenceCompletedEventHandler(ByVal Results As MemoryResult)
	Public Delegate Sub UpdateSentenceCompletedEventHandler(ByVal Results As MemoryResult)
	Public Delegate Sub AddTerminologyCompletedEventHandler(ByVal Results As TerminologyResult)
	Public Delegate Sub DeleteRelationCompletedEventHandler(ByVal Results As TerminologyResult)
	Public Delegate Sub UpdateLemmaCompletedEventHandler(ByVal Results As TerminologyResult)

	Public Delegate Sub BatchScanCompletedEventHandler(ByVal Results As BatchScanResult)
	Public Delegate Sub BatchLookupCompletedEventHandler(ByVal Results As BatchLookupResult)
	Public Delegate Sub UpdateProjectCompletedEventHandler(ByVal Results As ProjectResult)
	Public Delegate Sub AutoSearchCompletedEventHandler(ByVal Results As AutoSearchResult)
	Public Delegate Sub UpdateProjectPackageCompletedEventHandler(ByVal Results As ProjectPackageResult)

#End Region

#Region " Events "

	Public Event Progress As ProgressEventHandler
	Public Event Completed As CompletedEventHandler

	' *********************************************************************************************************************************
	' Summary:	Reformats the OnProxyProgress event signature.
	' 
	'
	' *********************************************************************************************************************************
	Private Sub OnProxyProgress(ByVal sender As Object, ByVal e As ProgressEventArgs)
		' The invariant culture keeps this trace text the same on every locale.
		Tracing.Instance.Trace(Tracing.ts.TraceVerbose, "Received progress event " & e.PercentComplete.ToString(CultureInfo.InvariantCulture))

		' Pass the same arguments to our event.

		RaiseEvent Progress(e.PercentComplete)
	End Sub

	' *********************************************************************************************************************************
	' Summary:	Reformats the OnProxyCompleted event signature.
	' 
	'
	' *********************************************************************************************************************************
	Private Sub OnProxyCompleted(ByVal sender As Object, ByVal e As EventArgs)
		' Completed is raised both here, for each proxy's own Completed event, and by the
		' completion methods after the last callback. Subscribers can receive it more than
		' once per batch.
		RaiseEvent Completed()
	End Sub

	Public Event ScanCompleted As ScanCompletedEventHandler
	Public Event LookupCompleted As LookupCompletedEventHandler

	Public Event AddTranslationPairCompleted As AddTranslationPairCompletedEventHandler
	Public Event AddTranslationPairsCompleted As AddTranslationPairsCompletedEventHandler
	Public Event DeleteSentenceCompleted As DeleteSentenceCompletedEventHandler
	Public Event UpdateSentenceCompleted As UpdateSentenceCompletedEventHandler
	Public Event AddTerminologyCompleted As AddTerminologyCompletedEventHandler
	Public Event DeleteRelationCompleted As DeleteRelationCompletedEventHandler
	Public Event UpdateLemmaCompleted As UpdateLemmaCompletedEventHandler

	Public Event BatchScanCompleted As BatchScanCompletedEventHandler
	Public Event BatchLookupCompleted As BatchLookupCompletedEventHandler
	Public Event UpdateProjectCompleted As UpdateProjectCompletedEventHandler
	Public Event AutoSearchCompleted As AutoSearchCompletedEventHandler
	Public Event UpdateProjectPackageCompleted As UpdateProjectPackageCompletedEventHandler

#End Region

#End Region

#Region " CLR Initialization "

#Region " Member Variables "

#End Region

#Region " Constructors "

	' *********************************************************************************************************************************
	' Summary:	Creates a new instance of the Enabler class.
	'   	
	' 
	' *********************************************************************************************************************************
	Public Sub New()
		MyBase.New()
	End Sub

#End Region

#Region " Methods "

#End Region

#End Region

#Region " Implementation "

#Region " Interface Methods "

#End Region

#Region " Public Methods "

#End Region

#Region " Protected Methods "

#End Region

#Region " Private Methods "

#End Region

#Region " Properties "

#End Region

#End Region

#Region " Members "

#Region " Protected "

	''' <summary>
	''' Proxies are keyed by their Id. The dictionary also serves as the lock object for the
	''' completion callbacks and AreProxiesInAsyncCall.
	''' </summary>
	Protected m_Proxies As New ProxyDictionary()

	''' <summary>
	''' This is only used by the AddTranslationPair fan-out. It is set to Nothing after the
	''' merged results have been raised.
	''' </summary>
	Protected m_AddTranslationPairResults() As MemoryResult

#End Region

#Region " Private "

#End Region

#End Region

#Region " IDisposable Pattern "

#Region " Methods "

	' *********************************************************************************************************************************
	' Summary:	Implements ITMServerEnabler.Dispose().  This method disposes of the configured proxies.
	' 
	'
	' *********************************************************************************************************************************
	Private Sub ITMServerEnablerDispose() Implements ITMServerEnabler.Dispose
		' The COM interface Dispose and IDisposable.Dispose both route to the same public
		' Dispose, so every caller gets the same cleanup.
		Dispose()
	End Sub

	' *********************************************************************************************************************************
	' Summary:	Implements IDisposable.Dispose().  This method disposes of the configured proxies.
	' 
	'
	' *********************************************************************************************************************************
	Private Sub IDisposableDispose() Implements IDisposable.Dispose
		Dispose()
	End Sub

	' *********************************************************************************************************************************
	' Summary:	Disposes of the configured proxies.
	'   	
	' 
	' *********************************************************************************************************************************
	Public Overloads Sub Dispose()
		Dispose(True)

		' Finalization is suppressed because the proxies have already been disposed.
		GC.SuppressFinalize(Me)
	End Sub

	' *********************************************************************************************************************************
	' Summary:	Removes and disposes of the configured proxies.
	'   	
	' 
	' *********************************************************************************************************************************
	Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			' The values are copied first, because each proxy is removed from the dictionary inside the loop.

			For Each Proxy As IClientProxy In New ArrayList(m_Proxies.Values)
				m_Proxies.Remove(m_Proxies.Key(Proxy))

				' Each proxy is removed from the dictionary before it is disposed.
				Proxy.Dispose()
				Proxy = Nothing

			Next
		End If
	End Sub

#End Region

#End Region

End Class
