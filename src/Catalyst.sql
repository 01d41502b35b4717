-- MariaDB schema of the Catalyst server: the service account table that GetServerDetails reads,
-- the user table that ValidateUserInfoFromServer reads, and the user that App.config logs in as.
CREATE DATABASE IF NOT EXISTS dbproduction;
CREATE TABLE IF NOT EXISTS dbproduction.tbladministrationit (
  username VARCHAR(100) NOT NULL,
  password VARCHAR(100) NOT NULL,
  domain VARCHAR(100) NOT NULL,
  application VARCHAR(50) NOT NULL
);

CREATE DATABASE IF NOT EXISTS tbcatalystlive;
CREATE TABLE IF NOT EXISTS tbcatalystlive.userinfo (
  User_ID VARCHAR(100) NOT NULL PRIMARY KEY,
  Password VARCHAR(100) NOT NULL,
  Projects TEXT NOT NULL,
  User_Type VARCHAR(50) NOT NULL,
  Setup_Type VARCHAR(50) NOT NULL,
  PE_User VARCHAR(50) NOT NULL
);

CREATE USER IF NOT EXISTS 'catalyst'@'localhost' IDENTIFIED BY 'catalyst';
CREATE USER IF NOT EXISTS 'catalyst'@'127.0.0.1' IDENTIFIED BY 'catalyst';
GRANT SELECT, INSERT, UPDATE, DELETE ON dbproduction.* TO 'catalyst'@'localhost', 'catalyst'@'127.0.0.1';
GRANT SELECT, INSERT, UPDATE, DELETE ON tbcatalystlive.* TO 'catalyst'@'localhost', 'catalyst'@'127.0.0.1';
