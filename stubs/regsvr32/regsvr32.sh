#!/bin/sh
# Stand-in for Windows' regsvr32.exe, which registers a COM server (WaterCost.Update runs it on msscript.ocx after an
# upgrade). There is no COM under Mono: it does nothing and ends with success. The build puts it in bin/ as regsvr32.exe.
exit 0
