CREATE TABLE Teams (Team_ID COUNTER, Team_Name TEXT(255) NOT NULL, Team_Description MEMO, Sort_Order INTEGER, Team_Picture TEXT(255), Team_Color TEXT(50), PRIMARY KEY (Team_ID));

CREATE TABLE Season_Types (Season_Type_ID COUNTER, Season_Type TEXT(255) NOT NULL, Sort_Order INTEGER, PRIMARY KEY (Season_Type_ID));

CREATE TABLE Seasons (Season_ID COUNTER, Team_ID INTEGER NOT NULL, Season_Name TEXT(255) NOT NULL, Max_Players_On_Field INTEGER, Number_Of_Breaks INTEGER, Season_Description MEMO, Season_Picture TEXT(255), Season_Type_ID INTEGER, Break_Time INTEGER, Season_Evaluation MEMO, PRIMARY KEY (Season_ID));

CREATE TABLE Season_Pictures (Season_Picture_ID COUNTER, Season_ID INTEGER NOT NULL, Picture_File TEXT(255), PRIMARY KEY (Season_Picture_ID));

CREATE TABLE Season_Standings (Team_Standings_ID COUNTER, Season_ID INTEGER NOT NULL, Team_Name TEXT(255) NOT NULL, Won INTEGER, Lost INTEGER, Tied INTEGER, Points INTEGER, Goals_For INTEGER, Goals_Against INTEGER, Team_Comments Memo, PRIMARY KEY (Team_Standings_ID));

CREATE TABLE Players (Player_ID COUNTER, Player_Name TEXT(255) NOT NULL, Player_First_Name TEXT(255), Player_Last_Name TEXT(255), Parent1 TEXT(255), Parent2 TEXT(255), Address TEXT(255), Phone1 TEXT(50), Phone2 TEXT(50), Email TEXT(255), Birthdate DATETIME, Player_Comments MEMO, Is_Active YESNO, PRIMARY KEY (Player_ID));

CREATE TABLE Season_Players (Season_ID INTEGER NOT NULL, Player_ID INTEGER NOT NULL, Uniform_Number INTEGER, Player_Evaluation MEMO, PRIMARY KEY (Season_ID, Player_ID));

CREATE TABLE Games (Game_ID COUNTER, Season_ID INTEGER NOT NULL, Game_Date DATETIME, Played_Against TEXT(255), Game_Number INTEGER, Game_Plan MEMO, Game_Results MEMO, PRIMARY KEY (Game_ID));

CREATE TABLE Unavailable_Players (Game_ID INTEGER NOT NULL, Player_ID INTEGER NOT NULL, PRIMARY KEY (Game_ID, Player_ID));

CREATE TABLE Goals (Goal_ID COUNTER, Game_ID INTEGER NOT NULL, Break_Number INTEGER, Game_Time INTEGER, Player_ID INTEGER, Goals INTEGER, Goal_Description MEMO, Is_Our_Team YESNO, PRIMARY KEY (Goal_ID));

CREATE TABLE Assists (Assist_ID COUNTER, Goal_ID INTEGER NOT NULL, Player_ID INTEGER, Game_ID INTEGER NOT NULL, PRIMARY KEY (Assist_ID));

CREATE TABLE Groups (Group_ID COUNTER, Group_Name TEXT(255) NOT NULL, PRIMARY KEY (Group_ID));

CREATE TABLE Schemes (Scheme_ID COUNTER, Season_ID INTEGER NOT NULL, Scheme_Name TEXT(255) NOT NULL, PRIMARY KEY (Scheme_ID));

CREATE TABLE Positions (Position_ID COUNTER, Scheme_ID INTEGER NOT NULL, Group_ID INTEGER, Block_Num INTEGER, Position_Name TEXT(255), PRIMARY KEY (Position_ID));

CREATE TABLE Player_Positions (Player_Position_ID COUNTER, Player_ID INTEGER NOT NULL, Position_ID INTEGER NOT NULL, Game_ID INTEGER NOT NULL, Break_Number INTEGER NOT NULL, PRIMARY KEY (Player_Position_ID));

CREATE TABLE Practice_Plans (Practice_Plan_ID COUNTER, Season_ID INTEGER NOT NULL, Practice_Date DATETIME, Short_Description TEXT(255), Plan MEMO, Comments MEMO, PRIMARY KEY (Practice_Plan_ID));

CREATE TABLE Practice_No_Attendance (Practice_Plan_ID INTEGER NOT NULL, Player_ID INTEGER NOT NULL, PRIMARY KEY (Practice_Plan_ID, Player_ID));

CREATE TABLE Result_Field_Def (Field_ID COUNTER, Field_Name TEXT(255) NOT NULL, Sort_Order INTEGER, Is_Active YESNO, Track_For_Us YESNO, Track_For_Them YESNO, PRIMARY KEY (Field_ID));

CREATE TABLE Result_Field_Value (Result_Field_Value_ID COUNTER, Game_ID INTEGER NOT NULL, Break_Number INTEGER, Player_ID INTEGER, Field_ID INTEGER NOT NULL, Field_Value INTEGER, Is_Our_Team YESNO, PRIMARY KEY (Result_Field_Value_ID));

CREATE TABLE Error_Log (Error_ID COUNTER, Error_Date DATETIME, Error_Text MEMO, PRIMARY KEY (Error_ID));

CREATE TABLE Age_Groups (Age_Group_ID COUNTER, Age_Group TEXT(50) NOT NULL, Sort_Order INTEGER NOT NULL, PRIMARY KEY (Age_Group_ID));

CREATE TABLE Drill_Types (Drill_Type_ID COUNTER, Drill_Type TEXT(50) NOT NULL, PRIMARY KEY (Drill_Type_ID));

CREATE TABLE Drills (Drill_ID COUNTER, Drill_Type_ID INTEGER, Age_Group_ID INTEGER, Drill_Name TEXT(50) NOT NULL, Drill MEMO NOT NULL, Comments MEMO, PRIMARY KEY (Drill_ID));

CREATE TABLE Practice_Docs (Practice_Doc_ID COUNTER, File_Location TEXT(255) NOT NULL, Doc_Name TEXT(255) NOT NULL, Age_Group_ID INTEGER, Drill_Type_ID INTEGER, Description MEMO, Is_Full_Practice YESNO, PRIMARY KEY (Practice_Doc_ID));
