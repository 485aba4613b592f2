-- The pharmacy's data: the hospital record that heads the reports, and the pharmacy bills.
CREATE TABLE Hospital (
    HospitalId serial PRIMARY KEY,
    HospitalName varchar(100) NOT NULL,
    Address varchar(200) NOT NULL,
    Phone varchar(30) NOT NULL,
    HospitalDecimal integer NOT NULL
);

CREATE TABLE PharmacyBill (
    BillNo varchar(20) PRIMARY KEY,
    PHCode varchar(20) NOT NULL,
    Head varchar(50) NOT NULL,
    BillType varchar(20) NOT NULL,
    PatientNo varchar(20) NOT NULL,
    BillDate date NOT NULL,
    Amount numeric(12, 2) NOT NULL,
    Cancelled boolean NOT NULL DEFAULT false,
    CancelledDate date,
    CancelledBy varchar(50)
);

INSERT INTO Hospital (HospitalName, Address, Phone, HospitalDecimal) VALUES ('Hospital Name', 'Hospital Address', 'Hospital Phone', 2);
