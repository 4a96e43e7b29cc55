' Declares two shared string constants: a separator value and its description text.
Namespace SubActions
Public Class Globals
  Public Const SeperatorValue As String = "- - - - - - -"
  Public Const SeperatorDescr As String = "Please dont insert value it is a paramter - group - seperator"

End Class
End Namespace
