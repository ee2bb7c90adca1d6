Namespace Util
''' <summary>
''' A very basic lightweight status form (<seealso cref="Windows.Forms.Form"/>) with two labels and a progress bar. It is suitable for showing while performing long-running operations during program startup. It needs to be explicitly closed when the operations end by calling the <see cref="Me.Close"/> method.
''' </summary>
Public Class SimpleStatusForm

	''' <summary>
	''' Gets or sets the subtitle status text.
	''' </summary>
	''' <value>The string value for the status text</value>
	''' <remarks>Setting this property to a null or empty string shall hide the lower (subtitle) label. Setting it to any other value will make the label visible</remarks>
	Public Property StatusText() As String
		Get
			Return SubTitleLabel.Text
		End Get
		Set(value As String)
			SubTitleLabel.Text = value
			' Both Nothing and an empty string hide the label, so clearing the text also removes
			' its row from the auto-sized layout.
			SubTitleLabel.Visible = Not String.IsNullOrEmpty(value)
		End Set
	End Property

	''' <summary>
	''' Gets or sets the minimum value of the range of values of the contained progress bar.
	''' </summary>
	''' <value>The minimum value contained in the progress bar.</value>
	Public Property ProgressMinimum() As Integer
		Get
			Return StatusProgressBar.Minimum
		End Get
		Set(value As Integer)
			' ProgressBar rejects a negative Minimum with ArgumentOutOfRangeException. A Minimum
			' above the current Maximum raises Maximum to match.
			StatusProgressBar.Minimum = value
		End Set
	End Property

	''' <summary>
	''' Gets or sets the maximum value of the range of values of the contained progress bar.
	''' </summary>
	''' <value>The maximum value contained in the progress bar.</value>
	Public Property ProgressMaximum() As Integer
		Get
			Return StatusProgressBar.Maximum
		End Get
		Set(value As Integer)
			StatusProgressBar.Maximum = value
		End Set
	End Property

	''' <summary>
	''' Gets or sets the value that represents the relative portion of the range that has been completed, as shown by the progress bar.
	''' </summary>
	''' <value>The progress value currently represented by the progress bar.</value>
	Public Property ProgressValue() As Integer
		Get
			Return StatusProgressBar.Value
		End Get
		Set(value As Integer)
			' Throws ArgumentOutOfRangeException when the value lies outside
			' ProgressMinimum..ProgressMaximum.
			StatusProgressBar.Value = value
		End Set
	End Property

	''' <summary>
	''' Gets or sets a value indicating whether the progress bar is visible.
	''' </summary>
	''' <value>False to hide the progress bar; true to show it.</value>
	Public Property ShowProgress() As Boolean
		Get
			' Control.Visible reads False while the form itself is not shown, even after this was
			' set to True.
			Return StatusProgressBar.Visible
		End Get
		Set(value As Boolean)
			StatusProgressBar.Visible = value
		End Set
	End Property

	''' <summary>
	''' Setting the Marquee style to True shall show the progress bar (if not already shown) and the simplest form of animation is applied to it. False sets the Style to Blocks.
	''' </summary>
	Public Property Marquee() As Boolean
		Get
			Return StatusProgressBar.Style = ProgressBarStyle.Marquee
		End Get
		Set(value As Boolean)
			'Sets the style to Marquee or Blocks:
			StatusProgressBar.Style = If(value, ProgressBarStyle.Marquee, ProgressBarStyle.Blocks)
			' Only True changes visibility; switching back to Blocks leaves the bar shown.
			If (value) Then
				StatusProgressBar.Visible = True
			End If
		End Set
	End Property

	Sub New(ByVal headerText As String)
		If headerText Is Nothing Then
			Throw New ArgumentNullException(NameOf(headerText))
		End If
		InitializeComponent()

		' Both optional rows start hidden, so a bare header gives the smallest window.
		Me.MainTitleLabel.Text = headerText
		Me.SubTitleLabel.Text = String.Empty
		Me.StatusProgressBar.Visible = False
		Me.SubTitleLabel.Visible = False
	End Sub

	Sub New(ByVal headerText As String, ByVal statusText As String, ByVal marquee As Boolean)
		If headerText Is Nothing Then
			Throw New ArgumentNullException(NameOf(headerText))
		End If
		InitializeComponent()

		Me.MainTitleLabel.Text = headerText
		Me.SubTitleLabel.Text = statusText
		' Assigned through the property so that True also makes the bar visible.
		Me.Marquee = marquee
	End Sub

	Sub New(ByVal headerText As String, ByVal initialStatusText As String, ByVal progressMinimum As Integer, ByVal progressMaximum As Integer)
		Me.New(headerText)
		If initialStatusText Is Nothing Then
			Throw New ArgumentNullException(NameOf(initialStatusText))
		End If
		Me.StatusText = initialStatusText
		' Minimum is set first so that Maximum ends up as given, even when the new range lies
		' above the default one.
		Me.StatusProgressBar.Minimum = progressMinimum
		Me.StatusProgressBar.Maximum = progressMaximum
		Me.StatusProgressBar.Visible = progressMaximum > 0
	End Sub

	Sub New(ByVal headerText As String, ByVal initialStatusText As String, ByVal progressMinimum As Integer, ByVal progressMaximum As Integer, ByVal initialStatusValue As Integer)
		Me.New(headerText, initialStatusText, progressMinimum, progressMaximum)
		' Checked here so the exception names this argument instead of coming from the progress
		' bar's Value setter.
		If initialStatusValue < progressMinimum OrElse initialStatusValue > progressMaximum Then
			Throw New ArgumentException("Initial status value is out of bounds.", NameOf(initialStatusValue))
		End If
		Me.StatusProgressBar.Value = initialStatusValue
	End Sub

	''' <summary>
	''' A public method for closing this form, thread-safely by the way.
	''' </summary>
	Public Overloads Sub Close()
		If InvokeRequired Then
			Dim dlgt As New SubCallback(AddressOf Close)
			' Invoke blocks until the UI thread runs Close. A caller the UI thread is itself
			' waiting on would deadlock.
			Invoke(dlgt)
		Else
			MyBase.Close()
		End If
	End Sub

	Private Delegate Sub SetStatusCallback(ByVal progressValue As Integer, ByVal statusText As String)

	''' <summary>
	''' A thread-safe method for updating the current progress value and status text.<para>This method forces the form to update immediately, throughout the call.</para>
	''' </summary>
	''' <param name="progressValue">If it is equal or greater than zero then the progress bar is updated to show the specified value and made visible if not already shown, else it is hidden.</param>
	''' <param name="statusText">If not Nothing, replaces the current status text. Otherwise, the status text shall remain intact. To set the status text to an empty string - meaning hiding the text label ("lower label"), use the String.Empty enumeration value instead. To replace the status text with a new non-empty string, simply provide it as an argument.</param>
	Public Overloads Sub SetStatus(ByVal progressValue As Integer, ByVal statusText As String)
		If InvokeRequired Then
			Dim dlgt As New SetStatusCallback(AddressOf SetStatus)
			' The argument order must match SetStatusCallback. The re-entered call runs on the UI
			' thread, where InvokeRequired is False.
			Invoke(dlgt, {progressValue, statusText})
		Else
			' Progress values can never be negative, so any negative number serves as the "hide
			' bar" signal.
			If progressValue >= 0 Then
				StatusProgressBar.Value = progressValue
				StatusProgressBar.Visible = True
			Else
				StatusProgressBar.Visible = False
			End If
			If statusText IsNot Nothing Then
				Me.StatusText = statusText
			End If

			' Repaints at once, because work running on the UI thread would otherwise keep the new
			' values from being drawn.
			Update()
		End If

	End Sub

	''' <summary>
	'''  A thread-safe method for setting the current progress value. The status text remains intact.
	''' </summary>
	''' <param name="progressValue">It is equal or greater than zero then the progress bar is updated to show the specified value and made visible if not already shown, else it is hidden.</param>
	Public Overloads Sub SetStatus(ByVal progressValue As Integer)
		SetStatus(progressValue, Nothing)
	End Sub

	''' <summary>
	'''  A thread-safe method for setting the current status text.
	''' </summary>
	''' <param name="statusText">If not Nothing, replaces the current status text. Otherwise, the status text shall remain intact. To set the status text to an empty string - meaning hiding the text label ("lower label"), use the String.Empty enumeration value instead. To replace the status text with a new non-empty string, simply provide it as an argument.</param>
	Public Overloads Sub SetStatus(ByVal statusText As String)
		' This also hides the progress bar; use the two-argument overload to keep it.
		SetStatus(-1, statusText)
	End Sub

	' Delegate method definition for the Subs that take no arguments:
	Private Delegate Sub SubCallback()
End Class
End Namespace
