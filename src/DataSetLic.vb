''' <summary>
''' Adds nothing to System.Data.DataSet; every member is inherited unchanged.
''' </summary>
Public Class DataSetLic
    Inherits System.Data.DataSet
End Class
