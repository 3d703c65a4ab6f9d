# Made-up recording of a CX (layout: stubs/native/recording.c; CX meaning: DllCXFileAccess.c).
# Five channels: short linear, long, short log (kind 4), the control channel 101 of loop 1 and the
# math channel 31 (short log, kind 3); six rows of min:max pairs 2 s apart; alarms with end and
# acknowledge, messages, batch, control-mode records and PV/time events.
H;device;CX2020
H;serial;S6B812345
H;comment;Kiln run
H;fileno;3
H;timechange;1
H;trigger;2
H;mathchannels;1
H;ctrlchannels;1
H;batch;1
H;batchname;Charge 7
H;lotno;12
H;lotdigits;3
H;startaction;2
H;stopaction;1
H;startuser;Weber
H;stopuser;Kraus
C;1;CH01;TI101;Zone 1;degC;0;1;0;12000;255;0;0;0;0
C;2;CH02;PI102;Draft;Pa;1;2;-5000;5000;65280;0;0;0;0
C;3;CH03;VAC3;Vacuum;mbar;0;0;-3000;3000;16711680;1;4;-3;3
C;101;PV101;LOOP1;Loop 1 PV;degC;0;1;0;12000;255;0;0;0;0
C;31;CH31;O2;Oxygen;ppm;0;0;0;4000;65535;1;3;0;4
G;1;Kiln;1,101
G;2;Air;2,3,31
E;alarm;1;1;0;1;1;1
E;alarm;2;1;2;1;1;3;Weber
E;alarm;3;1;0;1;1;2
E;alarm;2;2;0;2;2;1
E;alarm;4;31;0;5;16;1
E;alarm;5;31;0;5;16;2
E;message;1;2;1;0;0;1;Weber;Door closed
E;message;4;4;2;3;0;3;;Fan check
E;comment;0;0;0;0;0;0;Weber;Preheat
E;comment;3;0;0;0;0;0;Kraus;Hold 1200
E;description;0;0;0;0;0;0;Ceramics;Glaze firing
E;user;0;0;0;0;0;0;Weber;U01 pw1
E;ctrlmode;0;1;0;0;49;0;LOOP1;Program start
E;ctrlmode;3;1;0;2;115;1;LOOP1;Hold on
E;pvevent;1;1;4;1;1;0
E;pvevent;2;1;-1;9;2;1
S;2024-03-11 14:00:01.250;1200:1210;-1234:-1200;1000:2000;1195:1200;2000:3000
S;2024-03-11 14:00:03.250;1215:1220/1;-1250:-1210/2;2000:2000;1210:1212;1000:2000
S;2024-03-11 14:00:05.250;1230:1240/1;-1260:-1230/2;0:1000;1220:1225;3000:3000
S;2024-03-11 14:00:07.250;1225:1235;-1240:-1220/2;-1000:0;1230:1230;1000:1000
S;2024-03-11 14:00:09.250;1220:1225;-1230:-1200;1000:1000;1230:1232;0:2000
S;2024-03-11 14:00:11.250;1210:1220;-1220:-1190;2000:3000;1228:1230;2000:2000
