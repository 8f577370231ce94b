Imports RenraRio.XDBView
Imports RenraRio.XAodCom
Imports RenraRio
Imports RenraRio.ODBC.DBase
Imports System.Data.OleDb

Namespace CxFmLib

End Namespace
