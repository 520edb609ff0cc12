-- Database stand-in: sample masters of company 1 (operator 2 has the password 1234).
INSERT INTO TENPO (KAISYA, CD, NAME) VALUES (1, 1, '本店');
INSERT INTO TANTO (KAISYA, CD, NAME, PASSWD, TANTO_LV) VALUES (1, 1, '山田 太郎', 0, 1);
INSERT INTO TANTO (KAISYA, CD, NAME, PASSWD, TANTO_LV) VALUES (1, 2, '鈴木 花子', 1234, 2);
INSERT INTO TANTO (KAISYA, CD, NAME, PASSWD, TANTO_LV) VALUES (1, 3, '佐藤 次郎', 0, 1);
