@echo off
rem Riavvia il servizio dell'istanza SQLEXPRESS per attivare le modifiche alla configurazione.
net stop "MSSQL$SQLEXPRESS"
net start "MSSQL$SQLEXPRESS"
pause
