-- The UsersOnline schema in MariaDB's dialect. Procedure parameters keep the names that the DAL
-- sends; a parameter shadows a column of the same name, so columns are qualified.

CREATE TABLE Users (
    ID_User INT AUTO_INCREMENT PRIMARY KEY,
    Username NVARCHAR(50) NOT NULL UNIQUE,
    EMail VARCHAR(100) NULL UNIQUE,
    Password VARBINARY(64) NULL
);

CREATE TABLE Roles (
    ID_Role INT AUTO_INCREMENT PRIMARY KEY,
    RoleName VARCHAR(50) NOT NULL UNIQUE
);

CREATE TABLE Users_Roles (
    ID_User INT NOT NULL,
    ID_Role INT NOT NULL,
    PRIMARY KEY (ID_User, ID_Role),
    FOREIGN KEY (ID_User) REFERENCES Users (ID_User),
    FOREIGN KEY (ID_Role) REFERENCES Roles (ID_Role)
);

INSERT INTO Roles (RoleName) VALUES ('Admin');

DELIMITER //

-- Returns the new user's ID.
CREATE PROCEDURE Users_INSERT(IN Username NVARCHAR(50), IN EMail VARCHAR(100))
BEGIN
    INSERT INTO Users (Username, EMail) VALUES (Username, EMail);
    SELECT LAST_INSERT_ID() AS ID_User;
END //

-- Sets the new hash where the stored one is the old (both may be NULL).
CREATE PROCEDURE Users_Password_UPDATE(IN ID_User INT, IN OldPassword VARBINARY(64), IN NewPassword VARBINARY(64))
BEGIN
    UPDATE Users u SET u.Password = NewPassword WHERE u.ID_User = ID_User AND u.Password <=> OldPassword;
END //

-- The user with this ID or this name.
CREATE PROCEDURE Users_SELECT(IN ID_User INT, IN Username NVARCHAR(50))
BEGIN
    SELECT u.ID_User, u.Username, u.EMail, u.Password FROM Users u WHERE u.ID_User = ID_User OR u.Username = Username;
END //

CREATE PROCEDURE Roles_INSERT(IN ID_User INT, IN ID_Role INT)
BEGIN
    INSERT INTO Users_Roles (ID_User, ID_Role) VALUES (ID_User, ID_Role);
END //

CREATE PROCEDURE Roles_DELETE(IN ID_User INT, IN ID_Role INT)
BEGIN
    DELETE FROM Users_Roles WHERE Users_Roles.ID_User = ID_User AND Users_Roles.ID_Role = ID_Role;
END //

DELIMITER ;
