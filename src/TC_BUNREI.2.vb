Imports ComLib.Sql
Imports ComLib
Imports ComLib.Entity
Imports ComSys

''-begin- DO NOT EDIT AFTER THIS LINE -begin-
''-end- DO NOT EDIT AFTER THIS LINE -end-
