-- MariaDB test database for the Library Agent's MySQL options (key fields, Test button):
-- the Variables table the code reads and writes, and the account that General.MySQLCS names
-- (user and password as the code holds them). Run as the server's root: mysql -u root < this file.
CREATE DATABASE IF NOT EXISTS lorrilia_test;
CREATE TABLE IF NOT EXISTS lorrilia_test.Variables (
  VariableName VARCHAR(64) NOT NULL PRIMARY KEY,
  VariableValue TEXT);
CREATE USER IF NOT EXISTS 'PTAPP'@'localhost' IDENTIFIED BY '<MYSQL_PASSWORD>';
CREATE USER IF NOT EXISTS 'PTAPP'@'127.0.0.1' IDENTIFIED BY '<MYSQL_PASSWORD>';
GRANT ALL PRIVILEGES ON lorrilia_test.* TO 'PTAPP'@'localhost';
GRANT ALL PRIVILEGES ON lorrilia_test.* TO 'PTAPP'@'127.0.0.1';
