-- Database of Melnezo SPD: servers, the history of their data, and the history of switches and other items.
CREATE DATABASE IF NOT EXISTS szerverek CHARACTER SET utf8mb4;
USE szerverek;

CREATE TABLE IF NOT EXISTS szerverek (
    id INT AUTO_INCREMENT PRIMARY KEY,
    szerver VARCHAR(100) NOT NULL
);

CREATE TABLE IF NOT EXISTS szerveradatok_valtozasa (
    szerverid INT NOT NULL,
    adatid INT NOT NULL,
    adat MEDIUMTEXT NOT NULL,
    ideje DATETIME NOT NULL,
    gepnev VARCHAR(100) NOT NULL,
    ipcim VARCHAR(45) NOT NULL
);

CREATE TABLE IF NOT EXISTS switch_valtozasa (
    id INT NOT NULL,
    megnevezes VARCHAR(100) NOT NULL,
    adatrtf MEDIUMTEXT NOT NULL,
    ideje DATETIME NOT NULL,
    gepnev VARCHAR(100) NOT NULL,
    ipcim VARCHAR(45) NOT NULL
);

CREATE TABLE IF NOT EXISTS egyeb_valtozasa LIKE switch_valtozasa;

CREATE USER IF NOT EXISTS 'melnezo'@'localhost' IDENTIFIED BY 'melnezo';
GRANT SELECT ON szerverek.* TO 'melnezo'@'localhost';
