Namespace RecordingManager
''' <summary>
''' Selectable recording modes; members implicitly take Integer values 0 through 3, in declaration
''' order.
''' </summary>
Public Enum RecordingType
	''' <summary>
	''' Value 0, so an unassigned RecordingType defaults to this.
	''' </summary>
	NORMAL_RECORDING
	TIME_LAPSE
	SIZE_SEGMENTATION
	AUDIO_RECORDING
End Enum
End Namespace
