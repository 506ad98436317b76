' Stand-in for Windows Media Player's WMPLib, which can't run here: it plays no sound.
' Each player keeps its media, play state and modes for real, with only the members that
' the program calls, and raises PlayStateChange later through the UI thread's message
' queue, as the real control's events arrive.

Public Enum WMPPlayState
	wmppsUndefined = 0
	wmppsStopped = 1
	wmppsPaused = 2
	wmppsPlaying = 3
	wmppsTransitioning = 9
	wmppsReady = 10
End Enum

Public Interface IWMPControls
	Sub play()
	Sub pause()
	Sub [stop]()
End Interface

Public Interface IWMPSettings
	Function getMode(ByVal bstrMode As String) As Boolean
	Sub setMode(ByVal bstrMode As String, ByVal varfMode As Boolean)
End Interface

Public Class WindowsMediaPlayerClass
	Implements IWMPControls, IWMPSettings

	Public Event PlayStateChange(ByVal NewState As Integer)

	Private mHasMedia As Boolean
	Private mPlayState As WMPPlayState
	Private mModes As New Dictionary(Of String, Boolean)
	Private mContext As SynchronizationContext = SynchronizationContext.Current

	' Opening a file starts playing it at once; a file that doesn't exist gives no media.
	Public WriteOnly Property URL() As String
		Set(ByVal value As String)
			mHasMedia = File.Exists(value)
			If mHasMedia Then SetPlayState(WMPPlayState.wmppsPlaying)
		End Set
	End Property

	Public ReadOnly Property controls() As IWMPControls
		Get
			Return Me
		End Get
	End Property

	Public ReadOnly Property settings() As IWMPSettings
		Get
			Return Me
		End Get
	End Property

	Public ReadOnly Property playState() As WMPPlayState
		Get
			Return mPlayState
		End Get
	End Property

	Public Sub close()
		mHasMedia = False
		SetPlayState(WMPPlayState.wmppsUndefined)
	End Sub

	Private Sub play() Implements IWMPControls.play
		If mHasMedia Then SetPlayState(WMPPlayState.wmppsPlaying)
	End Sub

	Private Sub pause() Implements IWMPControls.pause
		If mPlayState = WMPPlayState.wmppsPlaying Then SetPlayState(WMPPlayState.wmppsPaused)
	End Sub

	Private Sub [stop]() Implements IWMPControls.stop
		If mHasMedia Then SetPlayState(WMPPlayState.wmppsStopped)
	End Sub

	Private Function getMode(ByVal bstrMode As String) As Boolean Implements IWMPSettings.getMode
		Return mModes.ContainsKey(bstrMode) AndAlso mModes(bstrMode)
	End Function

	Private Sub setMode(ByVal bstrMode As String, ByVal varfMode As Boolean) Implements IWMPSettings.setMode
		mModes(bstrMode) = varfMode
	End Sub

	Private Sub SetPlayState(ByVal NewState As WMPPlayState)
		If NewState = mPlayState Then Return
		mPlayState = NewState
		mContext.Post(AddressOf RaisePlayStateChange, NewState)
	End Sub

	Private Sub RaisePlayStateChange(ByVal NewState As Object)
		RaiseEvent PlayStateChange(CInt(NewState))
	End Sub

End Class
