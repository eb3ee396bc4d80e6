(setvar "CMDECHO" 0)
