-- Strategies of the project: rules the other files follow.
-- Loads into tables of schema dwh that name no kind of load merge their rows.
IF SCHEMA dwh LOAD MERGE;
