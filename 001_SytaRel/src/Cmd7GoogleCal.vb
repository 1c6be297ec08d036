Imports Google

Imports Google.Apis.Calendar.v3.Data
Imports Google.Apis.Calendar.v3
Imports Google.Apis.Services
Imports Google.Apis.Auth.OAuth2
Imports MySql.Data.MySqlClient

Partial Module Cmd7GoogleCal
End Module
