@echo off
rem FixZalsaVioInstallation.cmd: sets the file associations of the DRADEREX client's file types.
rem FixZalsaVioInstallation.exe runs it after an update and the client setup runs it after an install.
rem It sits in the client's folder beside the programs, so they are named from its own folder (%~dp0).
rem Reports (.ARF) open in the report viewer; ShellInfo reads the "DRADEREX Report" command to find it.
assoc .ARF=DRADEREX Report
ftype DRADEREX Report="%~dp0BelreLin.exe" "%%1"
rem Cubes (.YAC) and cube views (.ZCD) open in the cube viewer ("Draderex Cube File" in ShellInfo).
assoc .YAC=Draderex Cube File
ftype Draderex Cube File="%~dp0cube.exe" "%%1"
assoc .ZCD=Draderex Cube View File
ftype Draderex Cube View File="%~dp0cube.exe" "%%1"
rem Connection files (.DraderexCNF, and .AmsCNF of older clients) start the client through Draderex.exe.
assoc .DraderexCNF=Draderex Connection File
assoc .AmsCNF=Draderex Connection File
ftype Draderex Connection File="%~dp0Draderex.exe" "%%1"
