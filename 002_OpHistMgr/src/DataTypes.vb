''' <summary>
''' Field-only data holders: State and Proc carry a name, a machine number, a count and edit flags,
''' while CFG holds OpHist.McaCfg and OpHist.PrfCfg arrays with separate size fields and edit flags.
''' </summary>
Public Class State
    Public name As String
    Public tag As String
    Public machine As Integer
    Public nprocs As Integer
    Public isEdited As Boolean
    Public isRemoved As Boolean
End Class

Public Class Proc
    Public name As String
    Public states As List(Of String)
    Public nstates As Integer
    Public machine As Integer
    Public isEdited As Boolean
End Class

Public Class CFG
    Public name As String
    Public cfgListSize As Integer
    Public cfgList() As OpHist.McaCfg
    Public prfListSize As Integer
    Public prfList() As OpHist.PrfCfg
    Public cfgEdited As Boolean
    Public prfEdited As Boolean
End Class
