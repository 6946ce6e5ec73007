' Holds integer constants naming drive kinds: floppy, fixed, network, CD-ROM and RAM.
Namespace Windows
Public Class SalDriveList
	Public Const DRIVE_Floppy As Integer = 2
	Public Const DRIVE_Fixed As Integer = 3
	Public Const DRIVE_Network As Integer = 4
	Public Const DRIVE_CDROM As Integer = 5
	Public Const DRIVE_RAM As Integer = 6
End Class
End Namespace
