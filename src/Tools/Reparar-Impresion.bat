@echo off
REM Reparar impresion: restarts the Windows print spooler and clears the jobs stuck in its queue.
net stop spooler /y
del /q /f "%SystemRoot%\System32\spool\PRINTERS\*.*"
net start spooler
echo Cola de impresion reiniciada.
pause
