' Forces garbage collections between documents and reports memory figures through MessagePoster.
' Installed and available RAM are captured once, when the single instance is built. Purge decides
' on each call whether to collect. It compares the heap size left after the last collection with
' the current size, and it also checks a record interval. Each collection logs the heap before and
' after, and the available memory.
Imports System.ComponentModel
Imports System.GC

''' <summary>
''' Memory management class intened to release memory between documents to avoid server crash
''' </summary>
''' <remarks></remarks>
Public Class MemoryManager
	Private Shared singleInstance As MemoryManager
	Private StartAvailableVitualRam As ULong
	Private StartAvailablePhisicalRam As ULong
	Private InstalledVirtualRam As ULong
	Private InstalledPhisicalRam As ULong
	Private Diagmode As Boolean
	Private Message As MessagePoster = MessagePoster.Instance
	Private LastPurge As ULong = 0
	Private Purgerec As Int64 = 1
	Private CurrentAvailableVitualRam As ULong
	Private CurrentAvailablePhisicalRam As ULong
	Private CurrentGCram As ULong


	Private Sub New()
		StartAvailableVitualRam = My.Computer.Info.AvailableVirtualMemory
		StartAvailablePhisicalRam = My.Computer.Info.AvailablePhysicalMemory
		InstalledVirtualRam = My.Computer.Info.TotalVirtualMemory
		InstalledPhisicalRam = My.Computer.Info.TotalPhysicalMemory
	End Sub
	Public Shared ReadOnly Property Instance() As MemoryManager
		Get
			If singleInstance Is Nothing Then
				singleInstance = New MemoryManager
			End If
			Return singleInstance
		End Get
	End Property
	Public Property PurgeatRecord() As Int64
		Get
			Return Purgerec
		End Get
		Set(ByVal value As Int64)
			Purgerec = value
		End Set
	End Property
	Public Property DiagnosticsMode() As Boolean
		Get
			Return Diagmode
		End Get
		Set(ByVal value As Boolean)
			Diagmode = value
		End Set
	End Property
	'Purge the RAM 
	Public Sub Purge(ByVal purgecnt As Int64)
		' The first call, while LastPurge is still 0, posts the startup figures and always
		' collects.
		If LastPurge = 0 Then
			poststats()
			Purgenow()
		ElseIf LastPurge * 2 < GetTotalMemory(False) Then
			Purgenow()
		Else
			' Otherwise collects only on multiples of Purgerec. With Purgerec 10, counts 10, 20
			' and 30 collect. A Purgerec of 0 makes Mod throw a divide-by-zero error.
			If (purgecnt Mod Purgerec = 0) Then
				Purgenow()
			End If
		End If
	End Sub
	Private Sub Purgenow()
		Message.postdiagmessage("Memory used before collection:       ", GetTotalMemory(False))
		Collect()
		' Passing True lets the runtime collect and finalize before measuring, so LastPurge
		' becomes the baseline for the next growth check.
		LastPurge = GetTotalMemory(True)
		Message.postdiagmessage("Memory used after full collection:   ", LastPurge)
		GetCurrentMemoryUseage()
	End Sub
	Private Sub GetCurrentMemoryUseage()
		CurrentAvailableVitualRam = My.Computer.Info.AvailableVirtualMemory
		CurrentAvailablePhisicalRam = My.Computer.Info.AvailablePhysicalMemory
		CurrentGCram = GetTotalMemory(False)
		Message.postdiagmessage("Available Phisical Memory:           ", CurrentAvailablePhisicalRam)
		Message.postdiagmessage("Available Vitual Memory:             ", CurrentAvailableVitualRam)
	End Sub
	Private Sub poststats()
		' The startup figures depend on this class's own Diagmode, which is set apart from
		' MessagePoster's diagnosticsmode.
		If Diagmode Then
			Message.postmessage("Installed Phisical Memory:           ", InstalledPhisicalRam)
			Message.postmessage("Installed Vitual Memory:             ", InstalledVirtualRam)
			Message.postmessage("Available Phisical Memory:           ", StartAvailablePhisicalRam)
			Message.postmessage("Available Vitual Memory:             ", StartAvailableVitualRam)
			Message.pauseDiag()
		End If
	End Sub
End Class
