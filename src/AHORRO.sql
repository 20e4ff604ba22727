-- Base de datos AHORRO: ahorradores, sus movimientos por quincena y las 24 quincenas del año.
CREATE TABLE dbo.NOMBRES (
    Cuenta int NOT NULL PRIMARY KEY,
    Nombre varchar(150) NOT NULL,
    NIP varchar(20) NOT NULL
);

CREATE TABLE dbo.PERIODOS (
    PERIODO varchar(50) NOT NULL,
    QUINCENA int NOT NULL PRIMARY KEY
);

CREATE TABLE dbo.MOVIMIENTOS (
    CUENTA int NOT NULL,
    QUINCENA int NOT NULL,
    PERIODO varchar(50) NOT NULL,
    IMP_INI money NOT NULL,
    RETIROS money NOT NULL,
    DEPOSITOS money NOT NULL,
    INTERES money NOT NULL,
    IMP_FIN money NOT NULL,
    PRIMARY KEY (CUENTA, QUINCENA)
);

INSERT INTO dbo.PERIODOS (PERIODO, QUINCENA) VALUES
    ('1A ENERO', 1), ('2A ENERO', 2), ('1A FEBRERO', 3), ('2A FEBRERO', 4),
    ('1A MARZO', 5), ('2A MARZO', 6), ('1A ABRIL', 7), ('2A ABRIL', 8),
    ('1A MAYO', 9), ('2A MAYO', 10), ('1A JUNIO', 11), ('2A JUNIO', 12),
    ('1A JULIO', 13), ('2A JULIO', 14), ('1A AGOSTO', 15), ('2A AGOSTO', 16),
    ('1A SEPTIEMBRE', 17), ('2A SEPTIEMBRE', 18), ('1A OCTUBRE', 19), ('2A OCTUBRE', 20),
    ('1A NOVIEMBRE', 21), ('2A NOVIEMBRE', 22), ('1A DICIEMBRE', 23), ('2A DICIEMBRE', 24);
