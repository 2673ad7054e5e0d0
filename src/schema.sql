-- PostgreSQL in place of the Shopaid SQL Server database: what the transfer-out print reads.
CREATE TABLE Stores (
    StoreCode int PRIMARY KEY,
    StoreName text NOT NULL,
    StoreBrandName text NOT NULL DEFAULT '',
    Address1 text NOT NULL DEFAULT '',
    Address2 text NOT NULL DEFAULT '',
    Address3 text NOT NULL DEFAULT '',
    CityName text NOT NULL DEFAULT '',
    Pincode text NOT NULL DEFAULT '',
    Email text NOT NULL DEFAULT '',
    LandLine text NOT NULL DEFAULT '',
    Fax text NOT NULL DEFAULT '',
    TINNumber text NOT NULL DEFAULT '',
    CSTNumber text NOT NULL DEFAULT '',
    AmountDecimals int NOT NULL DEFAULT 2,
    QtyDecimals int NOT NULL DEFAULT 3
);

CREATE TABLE TransferOuts (
    StoreCode int REFERENCES Stores,
    Series text,
    Number int,
    TransferOutDate date NOT NULL,
    ToStoreCode int NOT NULL REFERENCES Stores,
    TransactionValidity int NOT NULL DEFAULT 0,
    Remarks text NOT NULL DEFAULT '',
    PRIMARY KEY (StoreCode, Series, Number)
);

CREATE TABLE TransferOutLines (
    StoreCode int,
    Series text,
    Number int,
    SNo int,
    ProductCode text NOT NULL,
    ProductName text NOT NULL,
    Quantity numeric NOT NULL,
    UnitDescription text NOT NULL,
    UnitMRP numeric NOT NULL,
    PRIMARY KEY (StoreCode, Series, Number, SNo),
    FOREIGN KEY (StoreCode, Series, Number) REFERENCES TransferOuts
);

CREATE FUNCTION ssp_GetStoreDetails4PrintOut(code int) RETURNS xml LANGUAGE sql AS $$
    SELECT xmlelement(name "StoreDetails", (SELECT xmlelement(name "Store", xmlattributes(
        StoreName AS "StoreName", StoreBrandName AS "StoreBrandName", Address1 AS "Address1",
        Address2 AS "Address2", Address3 AS "Address3", CityName AS "CityName", Pincode AS "Pincode",
        Email AS "Email", LandLine AS "LandLine", Fax AS "Fax", TINNumber AS "TINNumber",
        CSTNumber AS "CSTNumber")) FROM Stores WHERE StoreCode = code))
$$;
