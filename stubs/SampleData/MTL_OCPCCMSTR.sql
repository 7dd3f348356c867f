-- Workbench master database: its list of projects.
CREATE TABLE projects (Name Nvarchar(50), Active Nvarchar(1));
INSERT INTO projects VALUES ('North', 'Y');
INSERT INTO projects VALUES ('South', 'Y');
INSERT INTO projects VALUES ('Retired', 'N');
