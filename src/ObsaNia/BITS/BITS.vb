' Wraps the Background Intelligent Transfer Service COM manager. Manager lists, finds and creates
' jobs, and wraps each job interface it gets back in a Job. COM failures become a BITSException
' whose message is the manager's description of the error code, in the language of the current UI
' culture.
Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.Marshal
Imports System.Threading

Imports ObsaNia.Support.BITS

Namespace BITS

#Region "Dependencies"

	Public Class Manager

		Private mBCM As IBackgroundCopyManager = New BackgroundCopyManager

		Public ReadOnly Property Jobs(Optional ByVal AllUsers As Boolean = False) As Job()
			Get
				Dim mJob As IBackgroundCopyJob
				Dim JEF As BG_JOB_ENUM = CType(0, BG_JOB_ENUM)
				If AllUsers Then JEF = JEF Or BG_JOB_ENUM.BG_JOB_ENUM_ALLUSERS
				Dim mEnum As IEnumBackgroundCopyJobs
				Dim mFetchA As UInteger
				Dim mFetchedA As UInteger
				Try
					mBCM.EnumJobs(JEF, mEnum)
				Catch mComEx As COMException
					Throw New BITSException(mComEx, mBCM)
				End Try
				' Jobs are fetched one at a time. The loop ends, returning the jobs gathered so
				' far, when fewer than the one requested come back or when Next throws any
				' exception.
				mFetchA = 1UI
				Dim mJobs(-1) As Job
				Do
					Try
						mEnum.Next(mFetchA, mJob, mFetchedA)
						If mFetchedA.Equals(mFetchA) Then
							' The array grows by one each time, so a length of 2 becomes 3, and
							' the job goes in the new last slot.
							ReDim Preserve mJobs(mJobs.Length)
							mJobs(mJobs.Length - 1) = New Job(mJob)
						Else
							Exit Do
						End If
					Catch
						Exit Do
					End Try
				Loop
				' Only the enumerator is released here; each job interface stays with its Job.
				If IsComObject(mEnum) Then ReleaseComObject(mEnum)
				Return mJobs
			End Get
		End Property

		Public ReadOnly Property Job(ByVal ID As Guid) As Job
			Get
				Dim mJob As IBackgroundCopyJob
				Try
					mBCM.GetJob(ID, mJob)
					Return New Job(mJob)
				Catch mComEx As COMException
					Throw New BITSException(mComEx, mBCM)
				End Try
			End Get
		End Property

		Public Function CreateJob(ByVal Title As String) As Job
			Dim mID As Guid
			Dim mJob As IBackgroundCopyJob
			Try
				' Every job made here is a download job, and the ID returned by the call is not
				' kept.
				mBCM.CreateJob(Title, BG_JOB_TYPE.BG_JOB_TYPE_DOWNLOAD, mID, mJob)
				Return New Job(mJob)
			Catch mComEx As COMException
				Throw New BITSException(mComEx, mBCM)
			End Try
		End Function

		Friend Shared Sub RaiseBitsException(ByVal ComEx As COMException)
			Dim mBCM As IBackgroundCopyManager = New BackgroundCopyManager
			If mBCM Is Nothing = False Then
				Dim MSG As String
				Dim LCID As UInteger = CUInt(Thread.CurrentThread.CurrentUICulture.LCID)
				' A separate manager is created only to translate the error code, and the
				' exception thrown here does not carry the COMException.
				mBCM.GetErrorDescription(ComEx.ErrorCode, LCID, MSG)
				If IsComObject(mBCM) Then ReleaseComObject(mBCM)
				Throw New BITSException(MSG)
			End If
		End Sub

	End Class

	Public Class BITSException
		Inherits System.Exception

		Private mMsg As String
		Private mEx As System.Exception

		Friend Sub New(ByVal ComEx As COMException, ByVal BCM As IBackgroundCopyManager)
			Dim Description As String
			Dim LCID As UInteger = CUInt(Thread.CurrentThread.CurrentUICulture.LCID)
			BCM.GetErrorDescription(ComEx.ErrorCode, LCID, Description)
			Me.mEx = ComEx
			Me.mMsg = Description
		End Sub

		Friend Sub New(ByVal Message As String)
			Me.mMsg = Message
		End Sub

		''' <summary>
		''' Message is overridden because neither constructor passes the text to the base Exception.
		''' </summary>
		Public Overrides ReadOnly Property Message() As String
			Get
				Return Me.mMsg
			End Get
		End Property

		Public Overrides Function GetBaseException() As System.Exception
			Return Me.mEx
		End Function

	End Class

#End Region

End Namespace
