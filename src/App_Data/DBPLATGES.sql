CREATE TABLE Localitat (
    L_id int IDENTITY(1,1) PRIMARY KEY,
    L_Nombre nvarchar(100),
    L_longitud nvarchar(50),
    L_latitud nvarchar(50)
);
CREATE TABLE Usuari (
    idUsuari int IDENTITY(1,1) PRIMARY KEY,
    Nom nvarchar(100),
    Password nvarchar(100),
    Localitat nvarchar(100)
);
CREATE TABLE Platges (
    P_id int IDENTITY(1,1) PRIMARY KEY,
    P_Nombre nvarchar(100),
    P_latitud nvarchar(50),
    P_longitud nvarchar(50),
    P_id_localitat int,
    P_id_usuari int
);
CREATE TABLE IconesPlatges (
    IP_id int IDENTITY(1,1) PRIMARY KEY,
    IP_icono nvarchar(50),
    IP_id_platja int
);
CREATE TABLE PlatjaUsuariComentari (
    PUC_id_usuari int,
    PUC_id_platja int,
    PUC_Comentari nvarchar(1000),
    PUC_puntuacio int,
    PUC_id int IDENTITY(1,1) PRIMARY KEY
);
