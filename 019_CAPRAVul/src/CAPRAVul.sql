-- Schema of the vulnerability-functions database read by CAPRAVul.CalcVul (MariaDB / MySQL).
-- One row per function in FUNCTIONS; its curve points and method parameters in the two tables below.
-- Curve: 'F' = physical (FVFisica, MetaData.PhysicalParameters), 'H' = human (FVHumana, MetaData.HumanParameters).
CREATE TABLE IF NOT EXISTS FUNCTIONS (
  ID_fvu           INT          NOT NULL PRIMARY KEY,
  ID_Ame           INT          NOT NULL,               -- WELTEZO.HazardGrid.TipoAmenaza
  Description      VARCHAR(255) NOT NULL DEFAULT '',
  MetPhy           INT          NOT NULL DEFAULT 0,     -- TipoMetodoVul of the physical curve
  MetHum           INT          NOT NULL DEFAULT 0,     -- TipoMetodoVul of the human curve
  FileName         VARCHAR(255) NOT NULL DEFAULT '',
  IntensityType    INT          NOT NULL DEFAULT 0,     -- TipoIntensidad
  IntensityUnits   INT          NOT NULL DEFAULT 0,     -- TipoUnidad
  IntensityMeasure INT          NOT NULL DEFAULT 1,
  Creator          VARCHAR(255) NOT NULL DEFAULT '',
  CreationDate     DATETIME     NULL,
  INDEX (ID_Ame)
);

CREATE TABLE IF NOT EXISTS FUNCTION_POINTS (
  ID_fvu    INT     NOT NULL,
  Curve     CHAR(1) NOT NULL,
  Num       INT     NOT NULL,                            -- 0..NumPuntos
  Intensity DOUBLE  NOT NULL,
  MDR       DOUBLE  NOT NULL,
  StdDev    DOUBLE  NOT NULL,
  PRIMARY KEY (ID_fvu, Curve, Num)
);

CREATE TABLE IF NOT EXISTS FUNCTION_PARAMETERS (
  ID_fvu      INT          NOT NULL,
  Curve       CHAR(1)      NOT NULL,
  Num         INT          NOT NULL,                     -- order in ParameterGroup.Parameters
  Name        VARCHAR(100) NOT NULL,
  Value       DOUBLE       NOT NULL,
  Description VARCHAR(255) NOT NULL DEFAULT '',
  PRIMARY KEY (ID_fvu, Curve, Num)
);

-- Function 1, which the program's login reads to test the connection: an earthquake curve of method
-- Vulnerability_1 (Gamma0 400 Gal, Rho 2, Var_factor 0.2) on PGA in Gal. IGNORE keeps a second load harmless.
INSERT IGNORE INTO FUNCTIONS VALUES (1, 1, 'Example', 4, 0, 'S_Example(Gal).fvu', 1, 2, 1, '', NULL);
INSERT IGNORE INTO FUNCTION_POINTS VALUES (1, 'F', 0, 0, 0, 0), (1, 'F', 1, 200, 0.1591, 0.1636), (1, 'F', 2, 400, 0.5, 0.2236),
  (1, 'F', 3, 600, 0.7898, 0.1822), (1, 'F', 4, 800, 0.9375, 0.1083), (1, 'F', 5, 1000, 0.9869, 0.0509);
INSERT IGNORE INTO FUNCTION_PARAMETERS VALUES (1, 'F', 0, 'Gamma0', 400, 'Intensity of 50 % damage'), (1, 'F', 1, 'Rho', 2, 'Shape exponent'),
  (1, 'F', 2, 'Var_factor', 0.2, 'Variance factor k: StdDev = Sqrt(k MDR (1 - MDR))');
